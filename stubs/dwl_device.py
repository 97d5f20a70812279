#!/usr/bin/env python3
"""Device stand-in: a plain replacement for the Digital Wireless unit that WelroLia writes.

It opens a pseudo-terminal pair, links --port to the slave side and registers that path in
Mono's file-backed registry (the folder in MONO_REGISTRY_PATH, else /etc/mono/registry) as a
SERIALCOMM value and as PortName under Enum\\USB\\VID_0403&<pid>\\DWL0\\Device Parameters, the
keys that WelroLia's GetUseComNo reads. It removes both when it ends (SIGTERM or SIGINT).

Protocol (our own design, the same as at the top of src/basComm.vb):
Request: a command byte, a memory byte, the address (4 bytes, big-endian), the length (2 bytes,
big-endian), the data of a write, then one checksum byte: the low byte of the sum of all bytes
before it. Commands: 0x41 enters the boot loader, 0x51 leaves it, 0x45 erases length bytes from
the address, 0x57 writes the data, 0x52 reads length bytes. Memories: 0 CPU flash, 1 DSP flash,
2 FPGA flash, 3 RF E2P. A write or a read carries 256 bytes at most.
Answer: 0x06 (ACK), followed for a read by the bytes and their own checksum byte; 0x15 (NAK) for a
bad checksum, an unknown command or memory, or a length over 256.

Flash erases to 0xFF and programs as NOR flash does (the byte kept is old AND new); the RF E2P
keeps bytes as written. With --dump FILE it writes, when it ends, every written byte of every
memory as lines "memory address 16-bytes-in-hex".
"""
import argparse
import os
import pty
import select
import shutil
import signal
import sys
import tty
from xml.sax.saxutils import escape, quoteattr
import xml.etree.ElementTree as ElementTree

ACK, NAK = 0x06, 0x15
ENTER, EXIT, ERASE, WRITE, READ = 0x41, 0x51, 0x45, 0x57, 0x52
FLASH_MEMORIES, E2P_MEMORY = (0, 1, 2), 3
MAX_DATA = 256
FRAME_GAP = 0.5  # seconds of silence that drop a partial frame
INSTANCE = 'DWL0'


class Unit:
    def __init__(self):
        self.memory = {m: {} for m in FLASH_MEMORIES + (E2P_MEMORY,)}
        self.written = {m: set() for m in self.memory}

    def byte(self, memory, address):
        return self.memory[memory].get(address, 0xFF)

    def answer(self, frame):
        """Answers one whole frame."""
        if sum(frame[:-1]) & 0xFF != frame[-1]:
            return bytes([NAK])
        command, memory = frame[0], frame[1]
        address = int.from_bytes(frame[2:6], 'big')
        length = int.from_bytes(frame[6:8], 'big')
        if memory not in self.memory:
            return bytes([NAK])
        if command == ERASE:
            for a in range(address, address + length):
                self.memory[memory].pop(a, None)
        elif command == WRITE:
            for a, value in zip(range(address, address + length), frame[8:-1]):
                if memory in FLASH_MEMORIES:
                    value &= self.byte(memory, a)
                self.memory[memory][a] = value
                self.written[memory].add(a)
        elif command == READ:
            data = bytes(self.byte(memory, a) for a in range(address, address + length))
            return bytes([ACK]) + data + bytes([sum(data) & 0xFF])
        return bytes([ACK])

    def dump(self, path):
        with open(path, 'w') as out:
            for memory, addresses in sorted(self.written.items()):
                for line in sorted({a & ~0xF for a in addresses}):
                    data = bytes(self.byte(memory, a) for a in range(line, line + 16))
                    out.write('%d %08X %s\n' % (memory, line, data.hex().upper()))


def frame_length(buffer):
    """The whole frame's length once its header is in, 0 while it isn't, -1 for a bad header."""
    if len(buffer) < 8:
        return 0
    command, length = buffer[0], int.from_bytes(buffer[6:8], 'big')
    if command not in (ENTER, EXIT, ERASE, WRITE, READ):
        return -1
    if command in (WRITE, READ) and length > MAX_DATA:
        return -1
    return 9 + (length if command == WRITE else 0)


def read_values(path):
    if not os.path.exists(path):
        return {}
    return {v.get('name'): v.text or '' for v in ElementTree.parse(path).getroot()}


def write_values(path, values):
    if not values:
        if os.path.exists(path):
            os.remove(path)
        return
    os.makedirs(os.path.dirname(path), exist_ok=True)
    with open(path, 'w') as out:
        out.write('<values>\n')
        for name, value in values.items():
            out.write('<value name=%s\ntype="string">%s</value>\n' % (quoteattr(name), escape(value)))
        out.write('</values>\n')


class Registration:
    """The port's SERIALCOMM value and USB device key in Mono's registry."""

    def __init__(self, port, pid):
        machine = os.path.join(os.environ.get('MONO_REGISTRY_PATH', '/etc/mono/registry'), 'LocalMachine')
        self.serialcomm = os.path.join(machine, 'hardware', 'devicemap', 'serialcomm', 'values.xml')
        self.device = os.path.join(machine, 'system', 'currentcontrolset', 'enum', 'usb',
                                   ('vid_0403&' + pid).lower())
        self.port = port

    def add(self):
        values = read_values(self.serialcomm)
        values[INSTANCE] = self.port
        write_values(self.serialcomm, values)
        parameters = os.path.join(self.device, INSTANCE.lower(), 'device parameters', 'values.xml')
        write_values(parameters, {'PortName': self.port})

    def remove(self):
        values = read_values(self.serialcomm)
        if values.get(INSTANCE) == self.port:
            del values[INSTANCE]
            write_values(self.serialcomm, values)
        shutil.rmtree(os.path.join(self.device, INSTANCE.lower()), ignore_errors=True)
        if os.path.isdir(self.device) and not os.listdir(self.device):
            os.rmdir(self.device)


def serve(master, unit):
    buffer = b''
    while True:
        ready, _, _ = select.select([master], [], [], FRAME_GAP)
        if not ready:
            buffer = b''
            continue
        buffer += os.read(master, 4096)
        while True:
            length = frame_length(buffer)
            if length < 0:
                os.write(master, bytes([NAK]))
                buffer = b''
            if length <= 0 or len(buffer) < length:
                break
            os.write(master, unit.answer(buffer[:length]))
            buffer = buffer[length:]


def main():
    parser = argparse.ArgumentParser(description=__doc__.splitlines()[0])
    parser.add_argument('--pid', default='PID_6015')
    parser.add_argument('--port', default='/tmp/ttyDWL0')
    parser.add_argument('--dump')
    args = parser.parse_args()

    master, slave = pty.openpty()
    tty.setraw(slave)
    if os.path.lexists(args.port):
        os.remove(args.port)
    os.symlink(os.ttyname(slave), args.port)
    registration = Registration(args.port, args.pid.upper())
    registration.add()
    unit = Unit()

    def stop(signum, frame):
        raise SystemExit(0)

    signal.signal(signal.SIGTERM, stop)
    signal.signal(signal.SIGINT, stop)
    print('%s on %s' % (args.pid.upper(), args.port), flush=True)
    try:
        serve(master, unit)
    finally:
        registration.remove()
        os.remove(args.port)
        if args.dump:
            unit.dump(args.dump)


if __name__ == '__main__':
    sys.exit(main())
