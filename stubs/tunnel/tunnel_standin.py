#!/usr/bin/python3
# Tunnel stand-in: a plain stand-in for the tunnel's device network (FTP server, heartbeats,
# rangefinder and dimensioner datagrams, camera telnet and image uploads). It sends only to
# this machine. Run with /usr/bin/python3 (needs Debian's python3-pyftpdlib); see --help.
import argparse, ipaddress, math, os, shlex, shutil, socket, socketserver, struct, sys
import tempfile, threading, time
import xml.etree.ElementTree as ET
from pyftpdlib.authorizers import DummyAuthorizer
from pyftpdlib.handlers import FTPHandler
from pyftpdlib.servers import ThreadedFTPServer

CFG = 'leapfrog_configuration.xml'
HEARTBEAT_PORT, FOCUS_PORT, CODEWORD_PORT, DIM_PORT = 10002, 5000, 10008, 10001
TRIGGER_BIT = 0x1        # Ranger.eFocusDataCondition.kFocusDataConditionEncoderTrigger
STEP_IN = 0.5            # belt travel between two rangefinder readings while a box passes
RUN = 20                 # readings before and after the box (the program keeps 16 of each)

HELP = """console / control-channel commands (sizes in the configuration's units, see 'status'):
  box L W H [mL mW mH] [at=Y]  a box of length L, width W, height H passes the tunnel:
                               rangefinder run (trigger while under the scan line), code words,
                               the dimensioner's result (mL x mW x mH if given, else L x W x H,
                               in the dimensioning units) and one BMP from each camera whose
                               upload target is this PC. Y = box centre left of the belt centre.
  place L W H [at=Y]           a box stands in the scan lines (live rangefinder values, camera
                               target distances) until 'clear'
  clear                        the belt is empty again
  status                       configuration, folders, devices and camera settings
  help                         this text
  quit                         stop the stand-in
each camera's network side: 127.0.0.2, .3, ... in the configuration's order; telnet on port 23
(user root, password root):
  ids_host IP PORT | ids_host restore | ids_host   set, restore (the tunnel's own), show the
                                                   camera's image upload target; answers OK"""


def log(*a):
    print('[tunnel]', *a, flush=True)


def is_local(addr):
    """True only for an address of this machine (loopback or a local interface), never multicast."""
    try:
        ip = ipaddress.ip_address(addr)
        if ip.version != 4 or ip.is_multicast or ip.is_unspecified:
            return False
        s = socket.socket(socket.AF_INET, socket.SOCK_DGRAM)
        try:
            s.bind((addr, 0))
        finally:
            s.close()
        return True
    except (ValueError, OSError):
        return False


def send_udp(src, dst, port, data):
    assert is_local(dst), dst
    s = socket.socket(socket.AF_INET, socket.SOCK_DGRAM)
    try:
        s.bind((src, 0))
        s.sendto(data, (dst, port))
    finally:
        s.close()


def fnum(node, attr, default=0.0):
    try:
        return float(node.get(attr))
    except (TypeError, ValueError, AttributeError):
        return default


class Pose:
    def __init__(self, mp, unit):
        a = mp.find('Angles') if mp is not None else None
        o = mp.find('Offsets') if mp is not None else None
        self.roll, self.pitch, self.yaw = (fnum(a, k) for k in ('Roll', 'Pitch', 'Yaw'))
        self.x, self.y, self.z = (fnum(o, k) / unit for k in ('X', 'Y', 'Z'))   # inches


class CameraDev:
    def __init__(self, node, unit, ip):
        self.number = int(node.get('Number', '0'))
        self.name = node.get('Name', 'Camera%d' % self.number)
        net = node.find('Network')
        self.mac = (net.get('MAC_ID', '') if net is not None else '').upper()
        mp = node.find('Mounting_Position')
        self.mount = (mp.get('Value', '') if mp is not None else '').lower()
        self.pose = Pose(mp, unit)
        self.ip = ip
        self.ids_host = None        # image upload target set over telnet; None: the tunnel's own
        self.lock = threading.Lock()

    def upload_target(self):
        return '%s %d' % self.ids_host if self.ids_host else 'tunnel (system setting)'

    def kind(self):
        if 'bottom' in self.mount:
            return 'bottom'
        if 'left' in self.mount or 'right' in self.mount or 'side' in self.mount:
            return 'side'
        return 'top'

    def target_distance(self, box):
        """Inches from the camera along its view to the box (or belt) it looks at."""
        p, k = self.pose, self.kind()
        if k == 'top':
            h = box['H'] if box else 0.0
            return (p.z - h) / math.cos(math.radians(p.pitch))
        if k == 'bottom':
            return abs(p.z) / math.cos(math.radians(p.pitch))
        side = 0.0
        if box:
            side = box['Y'] + box['W'] / 2 if p.y > 0 else box['Y'] - box['W'] / 2
        return abs(p.y - side) / math.cos(math.radians(p.yaw))


class Tunnel:
    def __init__(self, args):
        self.args = args
        self.pc = args.pc
        self.work = args.workdir or tempfile.mkdtemp(prefix='tunnel_standin_')
        src = args.sample
        if not os.path.exists(src):
            src = os.path.join(os.path.dirname(os.path.abspath(__file__)), src)
        if os.path.isdir(os.path.join(src, 'xml')):
            src = os.path.join(src, 'xml', CFG)
        for d in ('xml', 'update'):
            os.makedirs(os.path.join(self.work, d), exist_ok=True)
        shutil.copyfile(src, os.path.join(self.work, 'xml', CFG))
        self.load(os.path.join(self.work, 'xml', CFG))
        self.box_number = 0
        self.placed = None            # a box standing in the scan lines
        self.passing = None           # the box passing the scan line right now
        self.ranger_lock = threading.Lock()
        self.t0 = time.monotonic()
        self.stop = threading.Event()

    def load(self, path):
        root = ET.parse(path).getroot()
        sc = root.find('System_Configuration')
        units = (sc.findtext('Units') or '').lower()
        self.unit = 2.54 if 'metric' in units else 1.0          # user units per inch
        self.unit_name = 'cm' if self.unit != 1.0 else 'inches'
        fs = sc.find('Focus_Source')
        self.ranger_focus = fs is not None and fs.get('Input_Mode', '').strip().lower() == 'ranger'
        tach = sc.find('Tachometer')
        self.tach_per_inch = fnum(tach.find('Resolution'), 'Value', 20.0)
        self.speed = fnum(tach.find('Fixed_Belt_Speed'), 'Value', 250.0) * 12.0 / 60.0   # in/s
        self.belt = fnum(sc.find('Belt'), 'Width', 36.0) / self.unit
        ids = sc.find('IDS_Interface')
        self.ids_point = fnum(ids, 'TransmitPoint', 105.0) / self.unit
        dim = sc.find('Dimensioning_Settings')
        en = dim.find('Dimensioning') if dim is not None else None
        self.dimensioning = en is not None and en.get('Enabled', '0').strip() not in ('', '0')
        cert = dim.find('CERT') if dim is not None else None
        self.dim_cm = cert is not None and cert.get('Mode', '').strip() == '2'
        rc = root.find('Ranger_Configuration')
        self.ranger_pose = Pose(rc.find('Mounting_Position') if rc is not None else None, self.unit)
        self.cameras = [CameraDev(n, self.unit, '127.0.0.%d' % (i + 2))
                        for i, n in enumerate(root.findall('Camera_Configuration'))]

    def tach(self):
        return int((time.monotonic() - self.t0) * self.speed * self.tach_per_inch) & 0xFFFFFFFF

    # ---------------------------------------------------------------- heartbeats
    def heartbeats(self):
        while not self.stop.wait(self.args.heartbeat_period):
            if self.ranger_focus:
                b = bytearray(69)
                b[1:1 + 17] = self.args.ranger_mac.upper().encode()
                b[19:19 + len(self.args.ranger_ip)] = self.args.ranger_ip.encode()
                send_udp('127.0.0.1', self.pc, HEARTBEAT_PORT, bytes(b))
            for c in self.cameras:
                b = bytearray(191)
                b[60:60 + len(c.mac)] = c.mac.encode()
                b[78:78 + len(c.ip)] = c.ip.encode()
                send_udp(c.ip, self.pc, HEARTBEAT_PORT, bytes(b))

    # ---------------------------------------------------------------- rangefinder
    def ranger_y(self, y):
        """Tunnel Y (left of centre, inches) to the rangefinder's lateral axis in mils."""
        v = -(y - self.ranger_pose.y) * 1000.0
        return int(round(-v if abs(self.ranger_pose.yaw - 180.0) < 0.001 else v))

    def focus_datagram(self, box, trigger, number):
        if box:
            z = int(round(box['H'] * 1000))
            e1, e2 = self.ranger_y(box['Y'] + box['W'] / 2), self.ranger_y(box['Y'] - box['W'] / 2)
            left, right = min(e1, e2), max(e1, e2)
        else:
            z = left = right = 0
        return struct.pack('>BIIiiIH2x', 65, self.tach(), z, left, right,
                           TRIGGER_BIT if trigger else 0, number)

    def codeword_datagram(self, box, source):
        recs = []
        ys = range(-20, 1) if source == 0 else range(0, 21)   # dots of the left / right generator
        for idx, ymil in enumerate(y * 1000 for y in ys):
            h = 0
            if box:
                a, b = sorted((self.ranger_y(box['Y'] + box['W'] / 2), self.ranger_y(box['Y'] - box['W'] / 2)))
                h = int(round(box['H'] * 1000)) if a <= ymil <= b else 0
            recs.append(struct.pack('>H2xIIi', idx, (ymil + 25000) // 25, h, ymil))
        return struct.pack('>IHHH2x', self.tach(), source, 0, len(recs)) + b''.join(recs)

    def send_ranger(self, box, trigger=False, number=0, source=0):
        send_udp('127.0.0.1', self.pc, FOCUS_PORT, self.focus_datagram(box, trigger, number))
        send_udp('127.0.0.1', self.pc, CODEWORD_PORT, self.codeword_datagram(box, source))

    def ranger_idle(self):
        n = 0
        while not self.stop.wait(0.1):
            if self.ranger_focus:
                with self.ranger_lock:
                    self.send_ranger(self.placed, source=n & 1)
                n += 1

    # ---------------------------------------------------------------- box passing
    def pass_box(self, box, measured):
        self.box_number = (self.box_number % 65535) + 1
        num, dt = self.box_number, STEP_IN / self.speed
        out = ['box %d: %s' % (num, self.fmt(box))]
        if self.ranger_focus:
            with self.ranger_lock:
                steps = [(None, False)] * RUN + [(box, True)] * max(1, int(box['L'] / STEP_IN)) + [(None, False)] * RUN
                for i, (b, trig) in enumerate(steps):
                    if trig and (i == 0 or not steps[i - 1][1]):
                        self.passing = box
                        self.write_distances()
                    if not trig and self.passing:
                        self.passing = None
                        self.write_distances()
                    self.send_ranger(b, trig, num, i & 1)
                    time.sleep(dt)
            out.append('rangefinder: %d readings, %d with the encoder trigger' % (len(steps), len(steps) - 2 * RUN))
        else:
            self.passing = box
            self.write_distances()
            time.sleep(box['L'] / self.speed)
            self.passing = None
            self.write_distances()
        if self.dimensioning:
            f = 2.54 if self.dim_cm else 1.0
            text = '%.2f x %.2f x %.2f' % tuple(measured[k] * f for k in 'LWH')
            data = bytearray(27)
            data[13:15] = struct.pack('>H', 18)
            data[25:27] = struct.pack('>H', len(text))
            send_udp('127.0.0.1', self.pc, DIM_PORT, bytes(data) + text.encode())
            out.append('dimensioner: "%s" (%s)' % (text, 'cm' if self.dim_cm else 'inches'))
        # the cameras send once the box has passed the tunnel's image transmit point
        time.sleep(min(3.0, max(0.0, (self.ids_point - self.ranger_pose.x) / self.speed)))
        for c in self.cameras:
            out.append(self.upload(c, box))
        return '\n'.join(out)

    def upload(self, cam, box):
        with cam.lock:
            if not cam.ids_host:
                return '%s (%s): uploads to the tunnel (system setting), nothing sent' % (cam.name, cam.ip)
            ip, port = cam.ids_host
        if not is_local(ip):
            return '%s (%s): upload target %s is not this machine, nothing sent' % (cam.name, cam.ip, ip)
        img = self.bmp(cam, box)
        err = None
        for _ in range(10):
            s = socket.socket(socket.AF_INET, socket.SOCK_STREAM)
            try:
                s.bind((cam.ip, 0))
                # a camera sits on Ethernet: its segments are at most 1460 bytes, not loopback's 64 KB
                s.setsockopt(socket.IPPROTO_TCP, socket.TCP_MAXSEG, 1460)
                s.connect((ip, int(port)))
                s.sendall(img)
                s.close()
                return '%s (%s): sent %d-byte BMP to %s:%s' % (cam.name, cam.ip, len(img), ip, port)
            except OSError as e:
                err = e
                s.close()
                time.sleep(0.3)
        return '%s (%s): upload to %s:%s failed: %s' % (cam.name, cam.ip, ip, port, err)

    def bmp(self, cam, box):
        """8-bit greyscale BMP: the box as a brighter rectangle on a darker belt."""
        ppi, margin = self.args.image_ppi, 4.0
        rows = int((box['L'] + 2 * margin) * ppi)
        cols = int(self.belt * ppi)
        if cam.kind() == 'side':
            x0, x1 = 0.0, box['H']                                   # across: height above belt
        else:
            x0 = self.belt / 2 - box['Y'] - box['W'] / 2              # across: from the left belt edge
            x1 = x0 + box['W']
        c0, c1 = max(0, int(x0 * ppi)), min(cols, int(x1 * ppi))
        r0, r1 = int(margin * ppi), int((margin + box['L']) * ppi)
        stride = (cols + 3) & ~3
        belt_row = bytes([40]) * stride
        box_row = bytes([40]) * c0 + bytes([200]) * (c1 - c0) + bytes([40]) * (stride - c1)
        pixels = b''.join(box_row if r0 <= r < r1 else belt_row for r in range(rows))
        off = 14 + 40 + 1024
        dpm = int(ppi * 39.37)
        head = struct.pack('<2sIHHI', b'BM', off + len(pixels), 0, 0, off)
        info = struct.pack('<IiiHHIIiiII', 40, cols, rows, 1, 8, 0, len(pixels), dpm, dpm, 256, 0)
        pal = b''.join(bytes([g, g, g, 0]) for g in range(256))
        return head + info + pal + pixels

    # ---------------------------------------------------------------- camera target distances
    def write_distances(self):
        path = self.args.distance_file
        if not path:
            return
        box = self.passing or self.placed
        text = ''.join('%s %.3f\n' % (c.ip, c.target_distance(box)) for c in self.cameras)
        tmp = path + '.tmp'
        with open(tmp, 'w') as f:
            f.write(text)
        os.replace(tmp, path)

    # ---------------------------------------------------------------- commands
    def fmt(self, box):
        return '%.2f x %.2f x %.2f %s at %.2f' % tuple([box[k] * self.unit for k in 'LWH'] +
                                                     [self.unit_name, box['Y'] * self.unit])

    def parse_box(self, words):
        y = 0.0
        nums = []
        for w in words:
            if w.startswith('at='):
                y = float(w[3:])
            else:
                nums.append(float(w))
        if len(nums) not in (3, 6) or min(nums) <= 0:
            raise ValueError('give L W H, optionally measured mL mW mH, and at=Y')
        box = dict(zip('LWHY', [v / self.unit for v in nums[:3] + [y]]))
        meas = dict(zip('LWH', [v / self.unit for v in nums[3:6]])) if len(nums) == 6 else box
        return box, meas

    def command(self, line):
        words = shlex.split(line)
        if not words:
            return ''
        cmd, rest = words[0].lower(), words[1:]
        try:
            if cmd == 'box':
                box, meas = self.parse_box(rest)
                return self.pass_box(box, meas)
            if cmd == 'place':
                self.placed, _ = self.parse_box(rest)
                self.write_distances()
                return 'placed %s' % self.fmt(self.placed)
            if cmd == 'clear':
                self.placed = None
                self.write_distances()
                return 'belt empty'
            if cmd == 'status':
                return self.status()
            if cmd == 'help':
                return HELP
            if cmd == 'quit':
                self.stop.set()
                return 'bye'
            return 'error: unknown command %r (try help)' % cmd
        except ValueError as e:
            return 'error: %s' % e

    def status(self):
        a = self.args
        lines = ['PC address %s; FTP %s:%d serving %s (uploads land in %s)' % (
                     self.pc, a.ftp_host, a.ftp_port, self.work, os.path.join(self.work, 'update')),
                 'units %s; belt %.2f in at %.1f in/s, %.2f tach counts/in; dimensioning %s (%s)' % (
                     self.unit_name, self.belt, self.speed, self.tach_per_inch,
                     'on' if self.dimensioning else 'off', 'cm' if self.dim_cm else 'inches'),
                 'rangefinder: %s' % ('MAC %s, IP text %s' % (a.ranger_mac, a.ranger_ip)
                                       if self.ranger_focus else 'not the focus source, silent'),
                 'target distance file: %s' % (a.distance_file or '(none)'),
                 'placed box: %s' % (self.fmt(self.placed) if self.placed else 'none')]
        for c in self.cameras:
            with c.lock:
                st = 'ids_host ' + c.upload_target()
            lines.append('camera %d %s (%s) %s at %s: %s' % (c.number, c.name, c.kind(), c.mac, c.ip, st))
        return '\n'.join(lines)


# -------------------------------------------------------------------- FTP
def start_ftp(tun):
    auth = DummyAuthorizer()
    auth.add_user(tun.args.ftp_user, tun.args.ftp_password, tun.work, perm='elr')
    auth.override_perm(tun.args.ftp_user, os.path.join(tun.work, 'update'), perm='elradfmw', recursive=True)

    class Handler(FTPHandler):
        authorizer = auth

        def on_file_received(self, path):
            # the tunnel takes an uploaded configuration as its own
            if os.path.basename(path) == CFG:
                shutil.copyfile(path, os.path.join(tun.work, 'xml', CFG))
                log('configuration uploaded:', path)

    Handler.banner = 'tunnel stand-in FTP'
    server = ThreadedFTPServer((tun.args.ftp_host, tun.args.ftp_port), Handler)
    threading.Thread(target=server.serve_forever, daemon=True).start()
    return server


# -------------------------------------------------------------------- telnet (camera side)
def camera_telnet(tun, cam):
    class H(socketserver.StreamRequestHandler):
        def readline(self):
            line = b''
            while True:
                ch = self.rfile.read(1)
                if not ch:
                    return None
                if ch == b'\xff':                 # IAC: skip option negotiation
                    self.rfile.read(2)
                    continue
                if ch == b'\n':
                    return line.decode('ascii', 'replace').strip('\r\0 ')
                line += ch

        def say(self, text):
            self.wfile.write(text.replace('\n', '\r\n').encode())

        def handle(self):
            while True:
                self.say('login: ')
                user = self.readline()
                self.say('Password: ')
                pw = self.readline()
                if user is None or pw is None:
                    return
                if user == tun.args.telnet_user and pw == tun.args.telnet_password:
                    break
                self.say('Login incorrect\n\n')
            self.say(PROMPT)
            while True:
                line = self.readline()
                if line is None or line in ('exit', 'logout'):
                    return
                reply = camera_command(cam, line)
                self.say((reply + '\n' if reply else '') + PROMPT)

    socketserver.ThreadingTCPServer.allow_reuse_address = True
    srv = socketserver.ThreadingTCPServer((cam.ip, tun.args.telnet_port), H)
    srv.daemon_threads = True
    threading.Thread(target=srv.serve_forever, daemon=True).start()
    return srv


PROMPT = '# '


def camera_command(cam, line):
    """The camera's shell: ids_host [IP PORT | restore] sets or shows where its images go."""
    w = line.split()
    if not w:
        return ''
    if w[0] != 'ids_host':
        return '-sh: %s: not found' % w[0]
    with cam.lock:
        if len(w) == 1:
            return 'OK ' + cam.upload_target()
        if w[1:] == ['restore']:
            cam.ids_host = None
            return 'OK'
        try:
            ipaddress.IPv4Address(w[1])
            if len(w) == 3 and 0 < int(w[2]) < 65536:
                cam.ids_host = (w[1], int(w[2]))
                return 'OK'
        except ValueError:
            pass
    return 'ERROR usage: ids_host [IP PORT | restore]'


# -------------------------------------------------------------------- control channel
def start_control(tun):
    class H(socketserver.StreamRequestHandler):
        def handle(self):
            for raw in self.rfile:
                reply = tun.command(raw.decode('utf-8', 'replace').strip())
                self.wfile.write((reply + '\n.\n').encode())
                if tun.stop.is_set():
                    return

    socketserver.ThreadingTCPServer.allow_reuse_address = True
    srv = socketserver.ThreadingTCPServer(('127.0.0.1', tun.args.control_port), H)
    srv.daemon_threads = True
    threading.Thread(target=srv.serve_forever, daemon=True).start()
    return srv


def main():
    ap = argparse.ArgumentParser(description=__doc__ or 'Tunnel stand-in (sends only to this machine).',
                                 epilog=HELP, formatter_class=argparse.RawDescriptionHelpFormatter)
    ap.add_argument('sample', help='sample tunnel folder (holding xml/%s; a bare name is looked '
                                   'up beside this script) or the XML file itself; '
                                   'it is served from a working copy, the sample stays as it is' % CFG)
    ap.add_argument('--pc', default='127.0.0.1', help="this PC's address the program uses (default 127.0.0.1)")
    ap.add_argument('--workdir', help='working folder served by FTP (default: a new temp folder)')
    ap.add_argument('--ftp-host', default='127.0.0.1')
    ap.add_argument('--ftp-port', type=int, default=21)
    ap.add_argument('--ftp-user', default='FTP_USER')
    ap.add_argument('--ftp-password', default='FTP_PASSWORD')
    ap.add_argument('--telnet-port', type=int, default=23)
    ap.add_argument('--telnet-user', default='root')
    ap.add_argument('--telnet-password', default='root')
    ap.add_argument('--control-port', type=int, default=10099, help='TCP port on 127.0.0.1 taking the '
                    'console commands, one a line; each reply ends with a line "."')
    ap.add_argument('--distance-file', default=os.environ.get('CAMERA_TARGET_DISTANCE_FILE'),
                    help='camera target distance file (default $CAMERA_TARGET_DISTANCE_FILE)')
    ap.add_argument('--ranger-ip', default='192.168.0.40', help='IP text in the rangefinder heartbeat')
    ap.add_argument('--ranger-mac', default='00-0E-13-00-00-28')
    ap.add_argument('--heartbeat-period', type=float, default=1.0)
    ap.add_argument('--image-ppi', type=float, default=20.0, help='camera image pixels per inch')
    args = ap.parse_args()
    if not is_local(args.pc):
        sys.exit('--pc %s is not an address of this machine' % args.pc)

    tun = Tunnel(args)
    start_ftp(tun)
    for c in tun.cameras:
        camera_telnet(tun, c)
    start_control(tun)
    tun.write_distances()
    for target in (tun.heartbeats, tun.ranger_idle):
        threading.Thread(target=target, daemon=True).start()
    print(tun.status(), flush=True)
    log('ready; type "help" for the commands')

    def console():
        for line in sys.stdin:
            print(tun.command(line), flush=True)
            if tun.stop.is_set():
                return
        log('console closed; still serving (control port %d)' % args.control_port)

    threading.Thread(target=console, daemon=True).start()
    try:
        tun.stop.wait()
    except KeyboardInterrupt:
        pass
    if not args.workdir:
        shutil.rmtree(tun.work, ignore_errors=True)


if __name__ == '__main__':
    main()
