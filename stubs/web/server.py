#!/usr/bin/env python3
"""Stand-in for the web sites that the program asks, as one HTTP proxy on 127.0.0.1 (the program
reaches it through http_proxy): the vendor's port list and bad-port list, the hostip.info
location service, and the vendor's licence server, which refuses every key. Every other host and
path gets an HTTP error, as an unreachable site gives the program.
Usage: server.py PORT"""
import ipaddress
import os
import sys
from http.server import BaseHTTPRequestHandler, ThreadingHTTPServer
from urllib.parse import parse_qs, urlsplit

DATA = os.path.dirname(os.path.abspath(__file__))


def location(ip):
    """hostip's text for an address in iplocations.txt (IPv4 ranges), or None."""
    try:
        address = ipaddress.ip_address(ip)
    except ValueError:
        return None
    for line in open(os.path.join(DATA, 'iplocations.txt'), encoding='utf-8'):
        first, last, code, country, city = line.rstrip('\n').split('\t')
        if address.version == 4 and ipaddress.ip_address(first) <= address <= ipaddress.ip_address(last):
            return 'Country: %s (%s)\nCity: %s\n\nIP: %s\n' % (country, code, city, ip)
    return None


class Proxy(BaseHTTPRequestHandler):
    def log_message(self, *args):
        pass

    def do_GET(self):
        url = urlsplit(self.path)
        query = parse_qs(url.query)
        body = None
        if url.hostname == 'www.portlists.example' and url.path in ('/portlist.txt', '/badports.txt'):
            body = open(os.path.join(DATA, url.path[1:]), encoding='utf-8', newline='').read()
        elif url.hostname == 'api.hostip.info' and url.path == '/get_html.php':
            body = location(query.get('ip', [''])[0])
        elif url.hostname == 'www.vendor.example' and url.path == '/activate.cgi':
            body = 'REFUSED'
        elif url.hostname not in ('www.portlists.example', 'api.hostip.info', 'www.vendor.example'):
            self.send_error(502, 'Host not reachable')
            return
        if body is None:
            self.send_error(404)
            return
        data = body.encode('utf-8')
        self.send_response(200)
        self.send_header('Content-Type', 'text/plain')
        self.send_header('Content-Length', str(len(data)))
        self.end_headers()
        self.wfile.write(data)


try:
    server = ThreadingHTTPServer(('127.0.0.1', int(sys.argv[1])), Proxy)
except OSError as error:
    # A second `make run` finds the first one's stand-in on the port; that one serves both copies.
    sys.exit(f'server.py: port {sys.argv[1]}: {error.strerror}; the stand-in already there serves')
server.serve_forever()
