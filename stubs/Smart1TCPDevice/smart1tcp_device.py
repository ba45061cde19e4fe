#!/usr/bin/env python3
"""Stand-in for Smart1 TCP field devices (hardware that cannot be had here).

Each model listens on its own loopback address (base.first, base.first+1, ...) at the Smart1 port
(1001) and speaks the framing of the driver's cSM1TCP:
    0x0F | len_hi | len_lo (whole frame) | cmd (0x0A read, 0x14 write) | id_hi | id_lo | data | 0xF0
The reply has the same framing and echoes cmd and id. Registers live in memory: a read returns what
the last write stored (a write with no data resets the register to zeros); the clock register runs
from the host clock plus the offset the last clock write set; the real-time register is measured
from the simulated sensors; the EEPROM holds datalogger blocks (day, month, hour, minute, second,
interval, tag, length, then the samples) that VAR_DL_EEPROM / VAR_DL_EEPROM_ACK hand out one at a
time, ending with the single byte 0xCA.
UDP port 65535 answers the reset handshake: 0x4C -> 0x41, then 0x45 reboots the device.
The D9019 also serves its SD card (a folder) over the "Ralravik TCP" file protocol on --d9019-port:
"Welcome", identification, "Connected", then cmd|subcmd|len_lo|len_hi|payload requests. Its Smart1
pass-through (3/1 a frame, 3/2 the answer) reaches the Smart1 Wired devices on its channels (--channel,
the Smart1 Wired stand-in's device code, imported from stubs/Smart1WiredDevice).

Fault switches for trying the driver's recovery: --noise N sends N stray bytes before each reply,
--drop N closes the connection of each of the first N requests unanswered, --mute answers
nothing until a UDP reset.

    python3 stubs/Smart1TCPDevice/smart1tcp_device.py [--base 127.0.0] [--first 1]
        [--models WD,D9050,PROBEETH,IMPCOUNT,METEO,D9018,D9019] [--port 1001] [--d9019-port 7945]
        [--sd DIR] [--channel ADDR:MODEL:SERIAL:FIRMWARE]... [--timeout SECS]
Another name in --models is a device answering that model (one the driver does not know).
Prints "READY <ip> <model>" per device once listening; stops on SIGTERM, Ctrl-C or --timeout.
"""
import argparse, datetime, importlib.util, math, os, socket, socketserver, struct, sys, threading, time

_spec = importlib.util.spec_from_file_location('smart1_wired_device', os.path.join(
    os.path.dirname(os.path.abspath(__file__)), '..', 'Smart1WiredDevice', 'smart1_wired_device.py'))
wired = importlib.util.module_from_spec(_spec)
_spec.loader.exec_module(wired)

VAR_SERIAL, VAR_FIRMWARE, VAR_MODEL, VAR_FACTORY = 1, 2, 3, 5
VAR_DL_TIME, VAR_TRIGGER, VAR_EEPROM, VAR_REALTIME, VAR_SETUP = 16, 17, 21, 0x2D, 0x2E
VAR_RESET, VAR_PRINTER, VAR_EEPROM_ACK, VAR_AVVIO, VAR_DIGITALTIME = 0x49, 0x4A, 0x64, 0x65, 0x66
VAR_RESET_ETH = 4
VAR_PROBE_TAB, VAR_MICRO_RESET, VAR_TIMEOUT_RESET, VAR_TIMEOUT_MIN = 1281, 1300, 1301, 1302
VAR_RESET_DEVICE = 2829

MODELS = {  # model string, firmware
    'WD': ('WATCHDOG', '1.2.0'), 'D9050': ('D9050', '0.2.0'), 'PROBEETH': ('PROBEETH', '1.1.0'),
    'IMPCOUNT': ('IMPCOUNT', '5.0.0'), 'METEO': ('METEODL', '1.0.0'), 'D9018': ('D9018', '1.0.0'),
    'D9019': ('D9019', '1.0.0'),
}
log_lock = threading.Lock()


def say(*a):
    with log_lock:
        print(*a, flush=True)


def pic_float(value):
    """The device float: exponent byte, sign bit with the top 7 fraction bits, 16 fraction bits."""
    bits = struct.unpack('>I', struct.pack('>f', value))[0]
    return bytes([(bits >> 23) & 0xFF, ((bits >> 24) & 0x80) | ((bits >> 16) & 0x7F), (bits >> 8) & 0xFF, bits & 0xFF])


class Device:
    def __init__(self, kind, ip, serial):
        self.kind, self.ip = kind, ip
        self.model, firmware = MODELS.get(kind, (kind, '1.0.0'))  # any other name: a model of that name
        self.lock = threading.Lock()
        self.clock_offset = datetime.timedelta(hours=-3)
        self.regs = {VAR_SERIAL: serial.encode(), VAR_FIRMWARE: firmware.encode(), VAR_MODEL: self.model.encode(),
                     VAR_TRIGGER: bytes([0, 15, 0]), VAR_AVVIO: bytes([0])}
        if kind == 'D9018':
            self.regs.update({VAR_MICRO_RESET: struct.pack('<H', 3), VAR_TIMEOUT_RESET: struct.pack('<H', 5),
                              VAR_TIMEOUT_MIN: struct.pack('<H', 30)})
        if kind == 'IMPCOUNT':  # firmware 5: 28-byte setup, 78-byte printer settings
            self.regs[VAR_SETUP] = pic_float(1.0) * 4 + bytes(12)
            self.regs[VAR_PRINTER] = (bytes([1, 1, 1, 0, 0]) + b'm3  ') * 4 + b'CALRAVEL'.ljust(21) + b'C840'.ljust(21)
            self.regs[VAR_RESET] = bytes(1) + pic_float(0.0) * 4
            self.regs[VAR_RESET_ETH] = bytes([0, 3, 1])
            self.regs[VAR_DIGITALTIME] = bytes([0, 10])
        if kind == 'D9050':
            # two probes: channel, device type, address, probe type
            self.regs[VAR_PROBE_TAB] = bytes([1, 1, 1, 1, 2, 1, 2, 1])
            self.regs[VAR_SETUP] = bytes([1, 10, 0, 1, 1, 1, 1])
        self.counters = [0.0] * 4
        self.eeprom, self.pointer = self.log_samples(), 0
        self.muted, self.drop = False, 0

    # --- simulated sensors -------------------------------------------------------------------
    def now(self):
        return datetime.datetime.now() + self.clock_offset

    def sensor(self, n, t=None):
        t = time.time() if t is None else t
        return round(20.0 + n * 5 + 3 * math.sin(t / 600.0 + n), 2)

    def realtime(self):
        first = self.regs.get(VAR_AVVIO, b'\0')[:1] or b'\0'
        if self.kind == 'PROBEETH':
            return pic_float(self.sensor(0)) + pic_float(self.sensor(1) + 30) + first + bytes([3]) + pic_float(self.sensor(2))
        if self.kind == 'METEO':
            return (pic_float(self.sensor(0)) + pic_float(self.sensor(1) + 30) + first + bytes([6]) +
                    pic_float(1.2) + bytes([int(time.time() / 60) % 16]) + pic_float(self.sensor(2) / 5) + pic_float(1013.25))
        if self.kind == 'IMPCOUNT':
            out = b''
            for i in range(4):
                self.counters[i] += i + 1
                out += pic_float(i + 1.5) + pic_float(self.counters[i]) + pic_float(i + 1.0) + pic_float(self.counters[i] / 2)
            return out + bytes([1, 0, 1, 0, 0, 1])
        return bytes(8)

    def log_samples(self):
        """The EEPROM content: blocks of samples logged over the last hour."""
        start = self.now().replace(microsecond=0) - datetime.timedelta(hours=1)
        t0 = time.time() - 3600

        def header(tag, length):
            return bytes([start.day, start.month, start.hour, start.minute, start.second, 10, tag, length])
        if self.kind == 'PROBEETH':  # SHT probe: temperature and humidity per sample
            data = b''.join(pic_float(self.sensor(0, t0 + i * 600)) + pic_float(self.sensor(1, t0 + i * 600) + 30) for i in range(6))
            return [header(1, len(data)) + data]
        if self.kind == 'METEO':  # 21 bytes per sample
            data = b''.join(pic_float(self.sensor(0, t0 + i * 600)) + pic_float(50.0) + pic_float(1.0) + pic_float(3.5) +
                            pic_float(1010.0 + i) + bytes([i]) for i in range(4))
            return [header(4, len(data)) + data]
        if self.kind == 'D9050':  # one block per probe address
            return [header(ch, 24) + b''.join(pic_float(self.sensor(ch, t0 + i * 600)) for i in range(6)) for ch in (1, 2)]
        if self.kind == 'IMPCOUNT':  # 32 floats per record; interval as minutes, hours (the tag)
            data = b''.join(pic_float(i + 0.5) for i in range(32))
            return [header(0, len(data)) + data]
        return []

    # --- Smart1 registers --------------------------------------------------------------------
    def handle(self, cmd, var, data):
        with self.lock:
            if cmd == 0x0A:
                if var == VAR_DL_TIME:
                    n = self.now()
                    return bytes([n.second, n.minute, n.hour, n.isoweekday() % 7 + 1, n.day, n.month, n.year - 2000])
                if var == VAR_REALTIME:
                    return self.realtime()
                if var in (VAR_EEPROM, VAR_EEPROM_ACK):
                    if var == VAR_EEPROM:
                        self.pointer = 0
                    if self.pointer < len(self.eeprom):
                        self.pointer += 1
                        return self.eeprom[self.pointer - 1]
                    self.eeprom, self.pointer = [], 0
                    return bytes([0xCA])
                return self.regs.get(var, bytes(160))
            if cmd == 0x14:
                if var == VAR_DL_TIME and len(data) >= 7:
                    t = datetime.datetime(2000 + data[6], data[5], data[4], data[2], data[1], data[0])
                    self.clock_offset = t - datetime.datetime.now()
                elif var == VAR_RESET:
                    self.counters = [0.0] * 4
                    self.regs[var] = data
                elif var in (VAR_FACTORY, VAR_RESET_DEVICE):
                    say('REBOOT', self.ip, self.model)
                else:
                    self.regs[var] = data if data else bytes(len(self.regs.get(var, b'\0\0')))
                return b''
        return None


def frame(cmd, var, data):
    size = 7 + len(data)
    return bytes([0x0F, size >> 8, size & 0xFF, cmd, var >> 8, var & 0xFF]) + data + bytes([0xF0])


def read_frame(conn):
    buf = b''
    while True:
        b = conn.recv(1)
        if not b:
            return None
        if buf or b[0] == 0x0F:  # bytes before STX are skipped
            buf += b
        if len(buf) >= 3 and len(buf) >= (buf[1] << 8 | buf[2]):
            return buf


class Smart1Handler(socketserver.BaseRequestHandler):
    def handle(self):
        dev, opts = self.server.device, self.server.opts
        self.request.settimeout(30)
        while True:
            try:
                req = read_frame(self.request)
            except OSError:
                return
            if req is None:
                return
            if req[-1] != 0xF0 or len(req) < 7:
                continue
            cmd, var, data = req[3], req[4] << 8 | req[5], req[6:-1]
            with dev.lock:
                muted, dropped = dev.muted, dev.drop > 0
                if dropped:
                    dev.drop -= 1
            if dropped:  # a busy device drops the connection unanswered
                return
            if muted:
                continue
            reply = dev.handle(cmd, var, data)
            if reply is not None:
                self.request.sendall(bytes(opts.noise) + frame(cmd, var, reply))


class UdpReset(socketserver.BaseRequestHandler):
    def handle(self):
        data, sock = self.request
        dev = self.server.device
        if data[:1] == b'\x4c':
            sock.sendto(b'\x41', self.client_address)
        elif data[:1] == b'\x45':
            with dev.lock:
                dev.muted = False
            say('UDP-RESET', dev.ip, dev.model)


# --- D9019 SD card over the file protocol ------------------------------------------------------
class SdHandler(socketserver.BaseRequestHandler):
    def send(self, cmd, sub, payload=b''):
        self.request.sendall(bytes([cmd, sub, len(payload) & 0xFF, len(payload) >> 8]) + payload)

    def recv_exact(self, n):
        buf = b''
        while len(buf) < n:
            b = self.request.recv(n - len(buf))
            if not b:
                raise EOFError
            buf += b
        return buf

    def handle(self):
        sd, dev = self.server.sd, self.server.device
        self.request.settimeout(30)
        self.request.sendall(b'Welcome')
        link = None  # this connection's end of the channels' bus
        try:
            ident = self.request.recv(64)
            if not ident:
                return
            self.request.sendall(b'Connected')
            files, listing, rec_ptr, deleting = {}, [], 0, False
            while True:
                head = self.recv_exact(4)
                cmd, sub = chr(head[0]), chr(head[1])
                payload = self.recv_exact(head[2] | head[3] << 8)
                c, s = head[0], head[1]
                if cmd == '0' and sub == '1':  # read RTC
                    self.send(c, s, dev.now().strftime('%d/%m/%y-%H:%M:%S').encode())
                elif cmd == '0' and sub == '2':  # write RTC
                    t = datetime.datetime.strptime(payload.decode(), '%d/%m/%y-%H:%M:%S')
                    dev.clock_offset = t - datetime.datetime.now()
                    self.send(c, s, b'\x01')
                elif cmd == '0' and sub == '0':  # reboot
                    say('REBOOT', dev.ip, dev.model)
                    self.send(c, s, b'\x01')
                elif cmd == '1' and sub == '1':  # open file
                    path = os.path.join(sd, *payload.decode().replace('\\', '/').split('/'))
                    if os.path.isfile(path):
                        fid = len(files) + 1
                        files[fid] = open(path, 'rb').read()
                        self.current = fid
                        self.send(c, s, bytes([fid]) + str(len(files[fid])).encode())
                    else:
                        self.send(c, s, b'\x00')
                elif cmd == '1' and sub == '3':  # read file, 512 bytes a time
                    content = files.get(self.current, b'')
                    chunk, files[self.current] = content[:512], content[512:]
                    self.send(c, s, chunk)
                elif cmd == '1' and sub == '2':  # close file
                    files.pop(payload[0] if payload else 0, None)
                    self.send(c, s, b'\x01')
                elif cmd == '1' and sub == '6':  # reset the record pointer
                    rec_ptr = 0
                    self.send(c, s, b'\x01')
                elif cmd == '1' and sub in '45':  # last records of today's file from the pointer
                    path = os.path.join(sd, 'Data', 'Data_%s.csv' % dev.now().strftime('%Y%m%d'))
                    content = open(path, 'rb').read() if os.path.isfile(path) else b''
                    chunk = content[rec_ptr:rec_ptr + 512]
                    rec_ptr += len(chunk)
                    self.send(c, s, chunk)
                elif cmd == '5' and sub == '1':  # start the directory listing
                    folder = os.path.join(sd, 'Data')
                    listing = sorted(os.listdir(folder)) if os.path.isdir(folder) else []
                    self.send(c, s, b'\x01')
                elif cmd == '5' and sub == '2':  # next name: size (4 bytes, little end) and name
                    if listing:
                        name = listing.pop(0)
                        size = os.path.getsize(os.path.join(sd, 'Data', name))
                        self.send(c, s, struct.pack('<I', size) + name.encode())
                    else:
                        self.send(c, s)
                elif cmd == '6' and sub == '1':  # delete the day range dd mm yy dd mm yy
                    a = datetime.date(2000 + payload[2], payload[1], payload[0])
                    b = datetime.date(2000 + payload[5], payload[4], payload[3])
                    folder = os.path.join(sd, 'Data')
                    for name in os.listdir(folder):
                        try:
                            d = datetime.datetime.strptime(name[5:13], '%Y%m%d').date()
                        except ValueError:
                            continue
                        if a <= d <= b:
                            os.remove(os.path.join(folder, name))
                            say('DELETED', name)
                    self.send(c, s, b'\x01')
                elif cmd == '6' and sub == '2':  # delete finished
                    self.send(c, s, b'\x01')
                elif cmd == '7' and sub == '1':  # SD size in KB: total, available
                    used = sum(os.path.getsize(os.path.join(r, f)) for r, _, fs in os.walk(sd) for f in fs) // 1024
                    total = self.server.sd_kb
                    self.send(c, s, struct.pack('<II', total, max(total - used, 0)))
                elif cmd == '3' and sub == '1':  # Smart1 pass-through: the frame goes out on the channels' bus
                    if link is None:
                        link, far = socket.socketpair()
                        link.settimeout(0.2)
                        threading.Thread(target=wired.serve, args=(far, self.server.bus), daemon=True).start()
                    link.sendall(payload)
                    self.send(c, s, b'\x01')
                elif cmd == '3' and sub == '2':  # the bus's answer, none yet while it is empty
                    try:
                        self.send(c, s, link.recv(512) if link else b'')
                    except socket.timeout:
                        self.send(c, s)
                else:
                    self.send(c, s)
        except (EOFError, OSError, ValueError):
            return
        finally:
            if link is not None:
                link.close()


def make_sd(folder, dev):
    """A card with the channel file and today's and yesterday's CSV records, unless one exists."""
    data = os.path.join(folder, 'Data')
    os.makedirs(data, exist_ok=True)
    chf = os.path.join(folder, 'FileChSMART1.dat')
    if not os.path.exists(chf):
        rec = b''
        for n, (name, sensor, addr, desc, unit) in enumerate([('Temperature', 'PT100', 1, 'Room temperature', 'C'),
                                                             ('Humidity', 'UR', 2, 'Room humidity', '%')]):
            rec += bytes([60]) + name.encode().ljust(30, b'\0') + sensor.encode().ljust(30, b'\0') + struct.pack('<H', addr)
            rec += desc.encode().ljust(50, b'\0') + unit.encode().ljust(15, b'\0')
        open(chf, 'wb').write(rec)
    for back in (1, 0):
        day = dev.now() - datetime.timedelta(days=back)
        path = os.path.join(data, 'Data_%s.csv' % day.strftime('%Y%m%d'))
        if os.path.exists(path):
            continue
        lines = []
        for m in range(0, (day.hour * 60 + day.minute) if back == 0 else 24 * 60, 60):
            t = day.replace(hour=m // 60, minute=m % 60, second=0)
            for ch in (1, 2):
                lines.append('%s;60;Smart1;OK;%d;CH%d;C;Channel %d;PT100;%d;%.2f' % (t.strftime('%H%M%S'), ch, ch, ch, ch, dev.sensor(ch, t.timestamp())))
        open(path, 'w', newline='').write(''.join(l + '\r\n' for l in lines))


class Server(socketserver.ThreadingMixIn, socketserver.TCPServer):
    daemon_threads = True
    allow_reuse_address = True


class UdpServer(socketserver.ThreadingMixIn, socketserver.UDPServer):
    daemon_threads = True
    allow_reuse_address = True


def main():
    p = argparse.ArgumentParser()
    p.add_argument('--base', default='127.0.0')
    p.add_argument('--first', type=int, default=1)
    p.add_argument('--models', default='WD,D9050,PROBEETH,IMPCOUNT,METEO,D9018,D9019')
    p.add_argument('--port', type=int, default=1001)
    p.add_argument('--d9019-port', type=int, default=7945)
    p.add_argument('--sd', default=None, help='folder of the D9019 SD card (default: a new one under /tmp)')
    p.add_argument('--sd-kb', type=int, default=4096)
    p.add_argument('--channel', action='append', help='a Smart1 Wired device on the D9019 channels (default: '
                   '1:C825:SN00000901:1.02 and 2:C118:SN00000902:1.00, the addresses of the card\'s channel file)')
    p.add_argument('--noise', type=int, default=0)
    p.add_argument('--drop', type=int, default=0)
    p.add_argument('--mute', action='store_true')
    p.add_argument('--timeout', type=float, default=0, help='stop after this many seconds (0: run until killed)')
    opts = p.parse_args()
    opts.noise = [0x55] * opts.noise
    servers = []
    for i, kind in enumerate(opts.models.split(',')):
        ip = '%s.%d' % (opts.base, opts.first + i)
        dev = Device(kind.strip().upper(), ip, 'SN%08d' % (opts.first + i))
        dev.muted, dev.drop = opts.mute, opts.drop
        s = Server((ip, opts.port), Smart1Handler)
        s.device, s.opts = dev, opts
        u = UdpServer((ip, 65535), UdpReset)
        u.device = dev
        servers += [s, u]
        if dev.kind == 'D9019':
            sd = opts.sd or os.path.join('/tmp', 'smart1tcp-sd-%d' % os.getpid())
            make_sd(sd, dev)
            f = Server((ip, opts.d9019_port), SdHandler)
            f.device, f.sd, f.sd_kb, f.bus = dev, sd, opts.sd_kb, wired.Bus()
            for spec in opts.channel or ['1:C825:SN00000901:1.02', '2:C118:SN00000902:1.00']:
                f.bus.add(spec)
            servers.append(f)
        say('READY', ip, dev.model)
    for s in servers:
        threading.Thread(target=s.serve_forever, daemon=True).start()
    try:
        time.sleep(opts.timeout if opts.timeout > 0 else 10 ** 9)
    except KeyboardInterrupt:
        pass


if __name__ == '__main__':
    main()
