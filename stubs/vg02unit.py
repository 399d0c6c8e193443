#!/usr/bin/env python3
"""Stand-in unit for VG02Config, not a real device: it answers on a pseudo-terminal as a legacy
VG02 (one text line) or as a VG02B (Modbus RTU, unit 1, holding registers 0 to 20).

    python3 stubs/vg02unit.py modbus|legacy PATH

It links PATH to its pty, prints it, and answers until it is stopped; type PATH as the port in
Preferences, Communications. A frame ends at a pause on the line. Mono's SerialPort opens the pty
only with stubs/ptyshim.so preloaded.
"""
import os, select, signal, sys, tty


def crc16(frame):
    crc = 0xFFFF
    for byte in frame:
        crc ^= byte
        for _ in range(8):
            crc = (crc >> 1) ^ 0xA001 if crc & 1 else crc >> 1
    return bytes([crc & 0xFF, crc >> 8])


class Modbus:
    def __init__(self):
        # firmware 2.1, 3 inputs, Meters/Second; d, rd, l_in, h_entry, h_tot, angle in thousandths
        values = (36000, 11000, 30500, 7250, 22125, 45000)
        self.regs = [2, 1, 3, 3] + [w for v in values for w in divmod(v, 0x10000)] + [0] * 5

    def answer(self, frame):
        # a frame whose checksum fails, such as the legacy probe's single &H3, is dropped
        if len(frame) < 8 or frame[-2:] != crc16(frame[:-2]) or frame[0] != 1:
            return b''
        fc = frame[1]
        addr, count = int.from_bytes(frame[2:4], 'big'), int.from_bytes(frame[4:6], 'big')
        if fc not in (3, 16):
            return b''
        if count == 0 or addr + count > len(self.regs):
            reply = bytes([1, fc | 0x80, 2])
        elif fc == 3:
            reply = bytes([1, 3, 2 * count]) + b''.join(
                r.to_bytes(2, 'big') for r in self.regs[addr:addr + count])
        else:
            for i in range(count):
                self.regs[addr + i] = int.from_bytes(frame[7 + 2 * i:9 + 2 * i], 'big')
            reply = frame[:6]
        return reply + crc16(reply)


class Legacy:
    # 3 inputs, Time (milliseconds); d, rd, h_tot, h_entry, l_in, angle
    line = b'3 t f  6  11  18.5  5.25  20.125  60'

    def answer(self, frame):
        if frame == b'\x03':
            return b'\x03' + self.line + b'\r'
        if frame[:1] == b'\x10' and frame[-1:] == b'\r':
            self.line = frame[1:-1]
            return b'\x10'
        return b''


def main():
    kind, path = sys.argv[1], sys.argv[2]
    unit = {'modbus': Modbus, 'legacy': Legacy}[kind]()
    master, slave = os.openpty()
    tty.setraw(slave)
    if os.path.lexists(path):
        os.remove(path)
    os.symlink(os.ttyname(slave), path)
    print(path, flush=True)
    signal.signal(signal.SIGTERM, lambda *args: sys.exit(0))
    frame = b''
    try:
        while True:
            if select.select([master], [], [], 0.05)[0]:
                frame += os.read(master, 512)
            elif frame:
                os.write(master, unit.answer(frame))
                frame = b''
    finally:
        os.remove(path)


if __name__ == '__main__':
    main()
