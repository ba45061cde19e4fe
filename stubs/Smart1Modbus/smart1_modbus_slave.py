#!/usr/bin/env python3
"""Stand-in for the Smart1 Modbus field devices (URT-BB-A, RTD-BB-A, URT-BB-L, RTD-BB-L) and, for the
NetScan windows, a C901 and a PD1000: a plain Modbus RTU slave on one end of a socat pseudo-terminal
pair. The other end is a link (default /tmp/ttyCALRAVEL0) that the program's port address points at.
Input and holding registers live in memory per slave address, so reads return what writes stored.

  python3 stubs/Smart1Modbus/smart1_modbus_slave.py [--link /tmp/ttyCALRAVEL0] [--timeout SECS]
          [--die-with-parent] [--stdin] [--device ADDR:MODEL ...]     (default 1:URT-BB-A 2:RTD-BB-A 3:URT-BB-L 4:RTD-BB-L 10:C901 11:PD1000)
With --stdin, each line "ADDR REG VALUE" read from standard input sets input register REG of slave ADDR,
as a measured value changes when the sensor's surroundings do.
The program is then started with MONO_CONFIG=<link>.mono-config (written here, see write_mono_config).
"""
import argparse, ctypes, os, re, select, signal, struct, subprocess, sys, termios, time, tty

SENSOR_TYPE = {"URT-BB-A": 0, "URT-BB-L": 0, "RTD-BB-A": 2, "RTD-BB-L": 2}


def float_words(value):
    """A float as two registers, low word first (the driver's ConvertSingle2DWord order)."""
    lo, hi = struct.unpack("<HH", struct.pack("<f", value))
    return [lo, hi]


def smart1_maps(model, address):
    inp, hold = {}, {}
    inp[0], inp[4] = 105, 2                                   # FW and HW revision
    for i, ch in enumerate(model):                            # model text, one character per register
        inp[5 + i] = ord(ch)
    for i in range(8):                                        # UUID
        inp[25 + i] = 0x1000 + address * 16 + i
    # LoRa module info as the driver reads it: firmware 1 12, DevEUI 70B3D57ED0000001 (each word
    # low byte first), AppEUI, network id, device state 1, RSSI -75, execution status 0
    for i, w in enumerate([1, 12, 0xB370, 0x7ED5, 0x00D0, 0x0100, 0, 0, 0, 0, 0x70B3, 0xD57E, 0xD000, 0x0002,
                           0x0013, 0x0001, 1, 0xFFB5, 0]):
        inp[50 + i] = w
    live = {103: 552, 107: 235, 108: 140, 109: 1093, 110: 237, 111: 1250, 112: 400, 113: 1, 114: 0, 115: 0, 116: 1}
    inp.update(live)
    hold.update({100: address, 101: 2, 102: 8, 103: 0, 104: 0, 105: 1})          # RS485 settings
    hold.update({200: 1, 201: 0, 202: 100, 203: 0, 204: 2, 205: 0, 206: 50, 207: 1})  # loops
    hold.update({300: 1, 301: 600, 302: 20, 303: 0, 304: 2, 305: 300, 306: 10})       # outputs
    hold.update({352: 10, 353: 60, 354: 1, 360: 1, 363: 0, 365: 1, 411: 14, 416: 1, 417: 1, 419: 3})
    for i, w in enumerate([0x7E2B, 0x1615, 0xAE28, 0xA6D2, 0xF7AB, 0x8815, 0xCF09, 0x3C4F, 1]):
        hold[400 + i] = w                                     # LoRa module key (each word low byte first), security
    hold[1000] = SENSOR_TYPE[model]
    for i, ch in enumerate("SN%08d" % (4000 + address)):
        hold[1001 + i] = ord(ch)
    for i, v in enumerate([1.0, 0.0, 1.0, 0.0, 1.0, 0.0]):   # UR, T, PT100 gain/offset at 1100..1111
        hold[1100 + 2 * i], hold[1101 + 2 * i] = float_words(v)
    hold[1112], hold[1113] = 1, 0
    hold[1998] = 1234                                         # manufacturer password
    return inp, hold


def other_maps(model):
    if model == "C901":
        return {}, {1: 901, 2: 500}
    if model == "PD1000":
        return {}, {0x1000 + i: (1000 if i == 0 else i) for i in range(18)}
    raise SystemExit("unknown model " + model)


def crc16(data):
    crc = 0xFFFF
    for b in data:
        crc ^= b
        for _ in range(8):
            crc = (crc >> 1) ^ 0xA001 if crc & 1 else crc >> 1
    return crc


def frame(body):
    return body + struct.pack("<H", crc16(body))


class Slave:
    def __init__(self, model, address):
        self.model = model
        self.inp, self.hold = smart1_maps(model, address) if model in SENSOR_TYPE else other_maps(model)

    def handle(self, fc, pdu):
        """Returns the reply PDU after the function code, or an exception code (int)."""
        if fc in (3, 4):
            start, count = struct.unpack(">HH", pdu[:4])
            if not 1 <= count <= 125:
                return 3
            regs = self.hold if fc == 3 else self.inp
            return bytes([count * 2]) + b"".join(struct.pack(">H", regs.get(start + i, 0)) for i in range(count))
        if fc == 6:
            reg, value = struct.unpack(">HH", pdu[:4])
            self.hold[reg] = value
            return pdu[:4]
        if fc == 16:
            start, count = struct.unpack(">HH", pdu[:4])
            values = struct.unpack(">%dH" % count, pdu[5:5 + 2 * count])
            if start == 2000 and self.model in SENSOR_TYPE:   # manufacturer login: compared with 1998
                if values[0] != self.hold.get(1998, 0):
                    return 2
            for i, v in enumerate(values):
                self.hold[start + i] = v
            return pdu[:4]
        return 1


def request_length(buf):
    """Bytes of the request frame at the head of buf, or None while incomplete."""
    if len(buf) < 2:
        return None
    if buf[1] in (3, 4, 6):
        return 8
    if buf[1] == 16:
        return 9 + buf[6] if len(buf) >= 7 else None
    return 8


def serve(fd, slaves, deadline, parent, measures):
    buf = b""
    sources = [fd] + ([sys.stdin] if measures else [])
    while (deadline is None or time.time() < deadline) and (parent is None or os.getppid() == parent):
        ready = select.select(sources, [], [], 0.5)[0]
        if sys.stdin in ready:
            line = sys.stdin.buffer.raw.readline()          # unbuffered: one line per select
            if not line:
                sources.remove(sys.stdin)
            elif line.split():
                addr, reg, value = map(int, line.split())
                slaves[addr].inp[reg] = value & 0xFFFF
        if fd not in ready:
            continue
        try:
            chunk = os.read(fd, 256)
        except OSError:
            time.sleep(0.05)
            continue
        if not chunk:
            time.sleep(0.01)
            continue
        buf += chunk
        while True:
            n = request_length(buf)
            if n is None or len(buf) < n:
                break
            req, buf = buf[:n], buf[n:]
            if crc16(req[:-2]) != struct.unpack("<H", req[-2:])[0]:
                buf = b""                                     # garbled: drop and resynchronise
                break
            slave = slaves.get(req[0])
            if slave is None:
                continue                                      # nobody at that address: no reply
            result = slave.handle(req[1], req[2:-2])
            if isinstance(result, int):
                os.write(fd, frame(bytes([req[0], req[1] | 0x80, result])))
            else:
                os.write(fd, frame(bytes([req[0], req[1]]) + result))


def write_mono_config(path):
    """Mono's SerialPort sets DTR/RTS when it opens a port; on a pseudo-terminal this kernel answers ENOTTY
    and Open fails. This copy of Mono's config answers that one call with isatty(fd) (the pty has no
    modem lines); a program run with MONO_CONFIG=path opens the link like a serial port."""
    try:
        with open("/etc/mono/config") as f:
            text = f.read()
    except OSError:
        return None
    entry = '<dllmap dll="MonoPosixHelper" target="$mono_libdir/libMonoPosixHelper.so" os="!windows">' \
            '<dllentry dll="libMonoPosixHelper.so" name="set_signal" target="isatty"/></dllmap>'
    text = re.sub(r'<dllmap dll="MonoPosixHelper"[^>]*/>', lambda m: entry, text)
    with open(path, "w") as f:
        f.write(text)
    return path


def main():
    ap = argparse.ArgumentParser()
    ap.add_argument("--link", default="/tmp/ttyCALRAVEL0")
    ap.add_argument("--timeout", type=float, default=None, help="exit after this many seconds")
    ap.add_argument("--device", action="append", default=None, help="ADDR:MODEL")
    ap.add_argument("--die-with-parent", action="store_true", help="exit when the process that started it ends")
    ap.add_argument("--stdin", action="store_true", help="read measured values (ADDR REG VALUE lines) from standard input")
    a = ap.parse_args()
    devices = a.device or ["1:URT-BB-A", "2:RTD-BB-A", "3:URT-BB-L", "4:RTD-BB-L", "10:C901", "11:PD1000"]
    slaves = {}
    for d in devices:
        addr, model = d.split(":")
        slaves[int(addr)] = Slave(model, int(addr))

    own = a.link + ".slave"
    for p in (a.link, own):
        if os.path.lexists(p):
            os.remove(p)
    socat = subprocess.Popen(["socat", "pty,raw,echo=0,link=" + own, "pty,raw,echo=0,link=" + a.link],
                             preexec_fn=lambda: ctypes.CDLL(None).prctl(1, signal.SIGTERM))  # dies with this process
    for _ in range(100):
        if os.path.exists(own) and os.path.exists(a.link):
            break
        time.sleep(0.05)
    fd = os.open(own, os.O_RDWR | os.O_NOCTTY)
    tty.setraw(fd)
    signal.signal(signal.SIGTERM, lambda *_: sys.exit(0))
    mono_config = write_mono_config(a.link + ".mono-config")
    print("Smart1 Modbus stand-in on %s: %s" % (a.link, ", ".join(devices)), flush=True)
    if mono_config:
        print("start the program with MONO_CONFIG=" + mono_config, flush=True)
    try:
        serve(fd, slaves, None if a.timeout is None else time.time() + a.timeout, os.getppid() if a.die_with_parent else None, a.stdin)
    finally:
        socat.terminate()
        socat.wait()
        if mono_config:
            os.remove(mono_config)


if __name__ == "__main__":
    main()
