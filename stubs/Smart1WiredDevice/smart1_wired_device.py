#!/usr/bin/env python3
"""Stand-in for Smart1 Wired field devices (a device, not rebuilt): several devices on one
loopback TCP port, speaking the framing of DriverSM1W.PicCommand, with registers in memory.

Request  1D LEN ADDR | n c_hi c_lo data(n) bcc_in | bcc_out 03    LEN = n+4
Reply    1D LEN ADDR | n 00 C8 data(n) bcc_in | bcc_out 03         (NAK: 00 C9, no data)
bcc_in is the XOR of n..data, bcc_out the XOR of LEN..bcc_in. Bytes before a 1D are skipped.

A request without data reads the register of its code (a known write code without data is a
plain command and is acknowledged; any other unset register gets a NAK); a request with data
stores it over the first bytes of the register(s) its code writes (the read code of the same
variable, as the driver's ReadCommands/WriteCommands tables pair them, else the code below it),
the bytes past it staying as they were (the clock's next event after a 7-byte clock write), and is
acknowledged.
The relay board keeps one state byte: 0100 (state, monostable, relay number, time) sets or
clears the relay's bit, 0101 returns the byte. The datalogger memory answers 0A04 (with a 3-byte
address/length payload: that slice; without: the first stored record) and 0A0D (the next record),
then 201 when no record is left; a clock write (0A01) right after that 201 is answered with 202
(clock synchronised), the status the datalogger drivers read after they set the clock at the end
of a download; 0A06 erases it and answers 255 (content not valid). Frames for an address not configured get no answer, as on a shared line.

  python3 smart1_wired_device.py --port 0 --device 5:C825:SN00000005:1.02 [--reg 5:0200:<hex>]
        [--record 7:<hex>]... [--eeprom 7:<hex>]
The chosen port is printed as "PORT <n>" on the first line of stdout.
"""
import argparse, socket, sys, threading

# write code -> read codes (wire order hi, lo), from DeviceSM1W.ReadCommands/WriteCommands.
PAIRS = {
    0x0003: [0x000B], 0x0008: [0x0007], 0x0009: [0x0500], 0x000C: [0x000A], 0x000E: [0x000D],
    0x0100: [0x0101], 0x0400: [0x0300], 0x0403: [0x0402], 0x0405: [0x0404], 0x0406: [0x0002],
    0x0600: [0x0206], 0x0601: [0x0602], 0x060B: [0x060C], 0x0615: [0x0614], 0x0617: [0x0616],
    0x0A01: [0x0A00], 0x0A03: [0x0A02], 0x0A08: [0x0A09], 0x0A09: [0x0A0A], 0x0A0C: [0x0A0B, 0x0A0D],
    0x0A0E: [0x0A0F], 0x0B06: [0x060B], 0x0B07: [0x070B], 0x0B08: [0x080B], 0x0B09: [0x090B],
    0x0B0A: [0x0B0B], 0x0B11: [0x0B12], 0x0B1B: [0x0B1A], 0x0BBA: [0x0BBB], 0x0BBC: [0x0BBD],
}
MODEL, FIRMWARE, SERIAL = 0x0001, 0x0006, 0x0007
DL_READ, DL_NEXT, DL_ERASE, DL_END, DL_INVALID = 0x0A04, 0x0A0D, 0x0A06, 201, 255
DL_CLOCK_WRITE, DL_SYNCHRONISED = 0x0A01, 202
RELAY_WRITE, RELAY_READ = 0x0100, 0x0101


def xor(bs):
    r = 0
    for b in bs:
        r ^= b
    return r


class Device:
    def __init__(self):
        self.regs = {}
        self.records = []
        self.next_record = 0
        self.eeprom = b""
        self.ended = False

    def write(self, targets, data):
        for target in targets:
            self.regs[target] = bytes(data) + self.regs.get(target, b"")[len(data):]


class Bus:
    def __init__(self):
        self.devices = {}
        self.lock = threading.Lock()

    def add(self, spec):
        """A device on the bus from ADDR:MODEL:SERIAL:FIRMWARE."""
        addr, model, serial, firmware = spec.split(":", 3)
        dev = self.devices.setdefault(int(addr), Device())
        dev.regs[MODEL], dev.regs[SERIAL], dev.regs[FIRMWARE] = model.encode("latin-1"), serial.encode("latin-1"), firmware.encode("latin-1")

    def answer(self, addr, code, data):
        """Status and data for one request, or None for no answer."""
        dev = self.devices.get(addr)
        if dev is None:
            return None
        with self.lock:
            ended, dev.ended = dev.ended, False
            if code == DL_CLOCK_WRITE and data and ended:
                dev.write((code - 1, code), data)
                return True, bytes([DL_SYNCHRONISED])
            if code == DL_READ and len(data) == 3:
                start = data[0] + data[1] * 256
                return True, dev.eeprom[start:start + data[2]]
            if code == DL_READ or (code == DL_NEXT and dev.records):
                dev.next_record = 0 if code == DL_READ else dev.next_record + 1
                if dev.next_record < len(dev.records):
                    return True, dev.records[dev.next_record]
                dev.ended = True
                return True, bytes([DL_END])
            if code == DL_ERASE:
                dev.records, dev.eeprom = [], b""
                return True, bytes([DL_INVALID])
            if code == RELAY_WRITE and len(data) >= 3:
                state = dev.regs.get(RELAY_READ, b"\x00")[0]
                bit = 1 << data[2]
                dev.regs[RELAY_READ] = bytes([state | bit if data[0] else state & ~bit & 0xFF])
                return True, b""
            if data:
                dev.write(PAIRS.get(code, [code - 1]) + [code], data)
                return True, b""
            if code in dev.regs:
                return True, dev.regs[code]
            return code in PAIRS, b""


def frame(addr, status, data):
    inner = bytes([len(data), status[0], status[1]]) + data
    inner += bytes([xor(inner)])
    outer = bytes([len(inner), addr]) + inner
    return b"\x1d" + outer + bytes([xor(outer), 0x03])


def serve(conn, bus):
    buf = b""
    with conn:
        while True:
            try:
                chunk = conn.recv(512)
            except OSError:
                return
            if not chunk:
                return
            buf += chunk
            while True:
                start = buf.find(b"\x1d")
                if start < 0:
                    buf = b""
                    break
                buf = buf[start:]
                if len(buf) < 2 or len(buf) < buf[1] + 5:
                    break
                size = buf[1] + 5
                req, buf = buf[:size], buf[size:]
                if req[-1] != 0x03 or xor(req[1:size - 2]) != req[size - 2]:
                    buf = req[1:] + buf          # not a frame here: look for the next 1D
                    continue
                addr, inner = req[2], req[3:size - 2]
                n = inner[0]
                if len(inner) != n + 4:
                    continue
                code, data = inner[1] * 256 + inner[2], inner[3:3 + n]
                if xor(inner[:-1]) != inner[-1]:
                    reply = (False, b"") if addr in bus.devices else None
                else:
                    reply = bus.answer(addr, code, data)
                if reply is None:
                    continue
                ok, payload = reply
                conn.sendall(frame(addr, (0x00, 0xC8) if ok else (0x00, 0xC9), payload if ok else b""))


def main():
    ap = argparse.ArgumentParser()
    ap.add_argument("--host", default="127.0.0.1")
    ap.add_argument("--port", type=int, default=1001)
    ap.add_argument("--device", action="append", default=[], help="ADDR:MODEL:SERIAL:FIRMWARE")
    ap.add_argument("--reg", action="append", default=[], help="ADDR:CODE(hex, hi lo):DATA(hex)")
    ap.add_argument("--record", action="append", default=[], help="ADDR:DATA(hex), one datalogger record")
    ap.add_argument("--eeprom", action="append", default=[], help="ADDR:DATA(hex)")
    a = ap.parse_args()
    bus = Bus()
    for d in a.device:
        bus.add(d)
    for r in a.reg:
        addr, code, data = r.split(":")
        bus.devices[int(addr)].regs[int(code, 16)] = bytes.fromhex(data)
    for r in a.record:
        addr, data = r.split(":")
        bus.devices[int(addr)].records.append(bytes.fromhex(data))
    for r in a.eeprom:
        addr, data = r.split(":")
        bus.devices[int(addr)].eeprom = bytes.fromhex(data)
    srv = socket.socket(socket.AF_INET, socket.SOCK_STREAM)
    srv.setsockopt(socket.SOL_SOCKET, socket.SO_REUSEADDR, 1)
    srv.bind((a.host, a.port))
    srv.listen(16)
    print("PORT %d" % srv.getsockname()[1], flush=True)
    while True:
        conn, _ = srv.accept()
        threading.Thread(target=serve, args=(conn, bus), daemon=True).start()


if __name__ == "__main__":
    sys.exit(main())
