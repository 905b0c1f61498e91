#!/usr/bin/env python3
"""Stand-in for the central server (the real one cannot be had here), for runs on this machine.

  central_server.py PORT PASSES_FILE

Listens on 127.0.0.1:PORT and answers the two requests the program makes:
  GET /C?<code4>?<card>?<1|2>?<dd/mm/yy>?<HH:MM>  keeps the pass as a line of PASSES_FILE
                                                 ("code card direction date time"), answers OK
  GET /C<code4>/DATETIME                         answers this machine's local time as
                                                 HH:MM:SS, then dd/mm/yy on the next line
Point the program at it with JB_SERVER_URL=http://127.0.0.1:PORT.
"""
import http.server
import re
import sys
import time


class Handler(http.server.BaseHTTPRequestHandler):
    def do_GET(self):
        parts = self.path.split('?')
        if parts[0] == '/C' and len(parts) == 6:
            with open(self.server.passes_file, 'a') as f:
                f.write(' '.join(parts[1:]) + '\n')
            self.reply('OK\r\n')
        elif re.fullmatch(r'/C\d{4}/DATETIME', self.path):
            now = time.localtime()
            self.reply(time.strftime('%H:%M:%S', now) + '\r\n' + time.strftime('%d/%m/%y', now) + '\r\n')
        else:
            self.send_error(404)

    def reply(self, text):
        body = text.encode('ascii')
        self.send_response(200)
        self.send_header('Content-Type', 'text/plain')
        self.send_header('Content-Length', str(len(body)))
        self.end_headers()
        self.wfile.write(body)


if __name__ == '__main__':
    if len(sys.argv) != 3:
        sys.exit(__doc__)
    server = http.server.HTTPServer(('127.0.0.1', int(sys.argv[1])), Handler)
    server.passes_file = sys.argv[2]
    server.serve_forever()
