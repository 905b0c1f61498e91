#!/usr/bin/env python3
"""Stand-in for the time-attendance program that runs beside this one (the real one cannot be had
here). It writes the files that program keeps and talks to this one through the command file.

  attendance.py setup SHARED_FOLDER CARD:NAME[:START:END] ...
      writes jb_log.INI in the current folder (pointing at SHARED_FOLDER), the shared jb_log.INI
      with the given workers (START/END as ddmmyy) and an empty fingers2.ini
  attendance.py cmd SHARED_FOLDER COMMAND [ARGUMENT]
      writes finger_cmd.txt and prints finger_res.txt when the reply comes (STOP_AUTO_VERIFY,
      START_AUTO_VERIFY and END_LEARN have none: it returns once the command is taken)
"""
import os
import sys
import time

RECORD_SIZE = 102000
NO_REPLY = ('STOP_AUTO_VERIFY', 'START_AUTO_VERIFY', 'END_LEARN')
WORKER_BASE, WORKER_DELTA = 2006, 150


def put_text(record, length_offset, text):
    data = text.encode('cp1255')
    record[length_offset] = len(data)
    record[length_offset + 1:length_offset + 1 + len(data)] = data


def setup(shared, workers):
    local = bytearray(RECORD_SIZE)
    put_text(local, 6, shared)
    with open('jb_log.INI', 'wb') as f:
        f.write(local)
    record = bytearray(RECORD_SIZE)
    for i, worker in enumerate(workers):
        card, name, start, end = (worker.split(':') + ['', ''])[:4]
        base = i * WORKER_DELTA
        record[WORKER_BASE + base] = 49
        put_text(record, 2007 + base, name)
        put_text(record, 2058 + base, card)
        record[2125 + base:2127 + base] = (i + 1).to_bytes(2, 'little')
        put_text(record, 2128 + base, start)
        put_text(record, 2135 + base, end)
    os.makedirs(shared, exist_ok=True)
    with open(os.path.join(shared, 'jb_log.INI'), 'wb') as f:
        f.write(record)
    open(os.path.join(shared, 'fingers2.ini'), 'wb').close()


def command(shared, lines, timeout=120):
    result = os.path.join(shared, 'finger_res.txt')
    if os.path.exists(result):
        os.remove(result)
    with open(os.path.join(shared, 'finger_cmd.txt'), 'w', newline='\r\n') as f:
        f.write('\n'.join(lines) + '\n')
    deadline = time.time() + timeout
    while time.time() < deadline:
        taken = not os.path.exists(os.path.join(shared, 'finger_cmd.txt'))
        if taken and lines[0] in NO_REPLY:
            return 0
        if taken and os.path.exists(result):
            time.sleep(0.3)
            with open(result, encoding='utf-8-sig') as f:
                sys.stdout.write(f.read())
            return 0
        time.sleep(0.2)
    print('no reply', file=sys.stderr)
    return 1


if __name__ == '__main__':
    if len(sys.argv) >= 3 and sys.argv[1] == 'setup':
        setup(sys.argv[2], sys.argv[3:])
    elif len(sys.argv) >= 4 and sys.argv[1] == 'cmd':
        sys.exit(command(sys.argv[2], sys.argv[3:]))
    else:
        sys.exit(__doc__)
