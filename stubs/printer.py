#!/usr/bin/env python3
"""Stand-in for a STATUS3 label printer on an RS-232C line (no printer is attached here).

It opens a pseudo-terminal, links its slave side at PATH (default COM1 in the current folder,
which is what the program opens for port 1) and answers from its own state:
  ENQ            -> STX, two spaces, status byte, remaining quantity (6 digits), ETX
  STX ... ETX    -> ACK; then prints ESC Q<n> labels (1 when absent), about one a second,
                    status 'G' while printing, 'A' when waiting for data
  other data     -> NAK
  CAN            -> ends the job, ACK
--paper N: labels of paper loaded (default: no limit); once it runs out the status is 'c'.
--save FILE: each label frame it takes (STX to ETX) is written to FILE.
--no-status: status replies turned off; ENQ is answered with NAK alone.
It runs until it is ended, and prints one line once its port is ready.
"""
import argparse
import os
import re
import select
import signal
import sys
import time
import tty

STX, ETX, ENQ, ACK, NAK, CAN = 0x02, 0x03, 0x05, 0x06, 0x15, 0x18
GRAPHIC = re.compile(rb'\x1bGM(\d{5}),')   # ESC GM<length>, then <length> bytes of graphic data
QUANTITY = re.compile(rb'\x1bQ(\d+)')
SECONDS_PER_LABEL = 1.0


def frame_end(frame):
    """Index of the ETX that ends the frame, or -1 while it is incomplete."""
    i = 1
    while i < len(frame):
        graphic = GRAPHIC.match(frame, i)
        if graphic:
            i = graphic.end() + int(graphic.group(1))
        elif frame[i] == ETX:
            return i
        else:
            i += 1
    return -1


class Printer:
    def __init__(self, paper, save, no_status):
        self.paper = paper          # None: no limit
        self.save = save
        self.no_status = no_status
        self.remaining = 0          # labels of the job still to print
        self.next_label = 0.0

    def status(self):
        if self.no_status:
            return bytes([NAK])
        if self.paper == 0:
            state = b'c'            # paper end
        elif self.remaining > 0:
            state = b'G'            # online, printing
        else:
            state = b'A'            # online, waiting for data
        return bytes([STX]) + b'  ' + state + b'%06d' % self.remaining + bytes([ETX])

    def take(self, frame):
        if self.save:
            with open(self.save, 'wb') as f:
                f.write(frame)
        quantities = QUANTITY.findall(frame)
        self.remaining = int(quantities[-1]) if quantities else 1
        self.next_label = time.monotonic() + SECONDS_PER_LABEL

    def cancel(self):
        self.remaining = 0

    def run(self):
        now = time.monotonic()
        if self.remaining > 0 and self.paper != 0 and now >= self.next_label:
            self.remaining -= 1
            if self.paper is not None:
                self.paper -= 1
            self.next_label = now + SECONDS_PER_LABEL


def serve(master, printer):
    pending = b''                   # label data whose ETX has not come yet
    while True:
        ready, _, _ = select.select([master], [], [], 0.05)
        printer.run()
        if not ready:
            continue
        data = pending + os.read(master, 65536)
        pending = b''
        replies = b''
        while data:
            if data[0] == STX:
                end = frame_end(data)
                if end < 0:
                    pending = data
                    break
                printer.take(data[:end + 1])
                replies += bytes([ACK])
                data = data[end + 1:]
            elif data[0] == ENQ:
                replies += printer.status()
                data = data[1:]
            elif data[0] == CAN:
                printer.cancel()
                replies += bytes([ACK])
                data = data[1:]
            else:
                replies += bytes([NAK])     # not label data: refused whole
                break
        if replies:
            os.write(master, replies)


def main():
    parser = argparse.ArgumentParser(description='Stand-in STATUS3 label printer.')
    parser.add_argument('path', nargs='?', default='COM1', help='where to link the port')
    parser.add_argument('--paper', type=int, default=None, help='labels of paper loaded')
    parser.add_argument('--save', default=None, help='file for each label frame taken')
    parser.add_argument('--no-status', action='store_true', help='answer ENQ with NAK alone')
    args = parser.parse_args()

    master, slave = os.openpty()    # the slave descriptor stays open for the program's reopens
    tty.setraw(slave)
    if os.path.lexists(args.path):
        os.remove(args.path)
    os.symlink(os.ttyname(slave), args.path)
    signal.signal(signal.SIGTERM, lambda *_: sys.exit(0))
    try:
        print('printer ready on ' + args.path, flush=True)
        serve(master, Printer(args.paper, args.save, args.no_status))
    finally:
        os.remove(args.path)


if __name__ == '__main__':
    main()
