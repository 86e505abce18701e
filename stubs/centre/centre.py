#!/usr/bin/env python3
"""Stand-in for the maker's update centre: a small TCP server that answers the worker's frames
(those that Module.VckRppExchange describes) from a data file. It listens on this machine, on the
port that the program's setting VckUpdatePort names, until its starter ends it.

    python3 centre.py DATA.json PORT [PURCHASES.json]

DATA.json holds the lowest client version served, the address of a newer client, and the
firmwares by device serial number; each image is made at start, of the size that its entry gives,
starting with the firmware's name (32 bytes) and version (2 bytes, little endian). Licences are
bought: without a purchases file no device has one. PURCHASES.json, which only a test writes,
lists the licences bought by serial number."""
import json
import socketserver
import struct
import sys

IDENT = b"VCKU"
OK, VERSION, FUNCTION, PARAMETERS, LICENCES_READ, LICENCE_SET, FIRMWARES_READ, FIRMWARE_READ, FIRMWARE_COMMIT = range(9)


def text(value, size):
    return value.encode("utf-8")[:size].ljust(size, b"\0")


def image(firmware):
    head = text(firmware["name"], 32) + struct.pack("<H", firmware["version"])
    body = bytes((i * 31 + firmware["version"]) & 0xFF for i in range(firmware["size"] - len(head)))
    return head + body


def licence(bought):
    year, month, day = map(int, bought["expiry"].split("-")) if bought.get("expiry") else (0, 0, 0)
    return struct.pack(">BBHBB", bought["type"], bought["channels"], year, month, day) + text(bought["model"], 32)


def firmware_header(f):
    return (text(f["name"], 32) + struct.pack(">H", f["version"]) + text(f["language"], 16)
            + text(f["description"], 64) + text(f["hardware_name"], 32) + struct.pack(">H", f["hardware_version"]))


def frame(function, error, data=b""):
    head = IDENT + bytes([function, error]) + struct.pack(">I", len(data))
    return head + data + bytes([sum(head + data) & 0xFF])


class Centre:
    def __init__(self, data, purchases):
        self.data = data
        self.purchases = purchases
        self.images = {serial: [image(f) for f in device["firmwares"]] for serial, device in data["devices"].items()}
        self.downloaded = set()

    def answer(self, function, request):
        serial, = struct.unpack(">i", request[:4])
        client, index = struct.unpack(">ii", request[72:80])
        serial = str(serial)
        if client < self.data["min_client_version"]:
            return VERSION, self.data.get("newer_client_url", "").encode("utf-8")
        bought = self.purchases.get(serial, [])
        firmwares = self.data["devices"].get(serial, {"firmwares": []})["firmwares"]
        if function == 1:
            return OK, struct.pack(">I", len(bought)) + b"".join(licence(b) for b in bought)
        if function == 2:
            return (OK, licence(bought[index])) if 0 <= index < len(bought) else (LICENCE_SET, b"")
        if function == 3:
            return OK, struct.pack(">I", len(firmwares)) + b"".join(firmware_header(f) for f in firmwares)
        if function == 4:
            if not 0 <= index < len(firmwares):
                return FIRMWARE_READ, b""
            self.downloaded.add((serial, index))
            return OK, self.images[serial][index]
        if function == 5:
            return (OK, b"") if (serial, index) in self.downloaded else (FIRMWARE_COMMIT, b"")
        return FUNCTION, b""


class Handler(socketserver.StreamRequestHandler):
    def handle(self):
        head = self.rfile.read(10)
        if len(head) < 10:
            return
        length, = struct.unpack(">I", head[6:10])
        rest = self.rfile.read(length + 1)
        function = head[4]
        if head[:4] != IDENT or len(rest) != length + 1 or sum(head + rest[:-1]) & 0xFF != rest[-1] or length != 80:
            error, data = PARAMETERS, b""
        else:
            error, data = self.server.centre.answer(function, rest[:-1])
        self.wfile.write(frame(function, error, data))


class Server(socketserver.ThreadingTCPServer):
    allow_reuse_address = True
    daemon_threads = True


def main():
    with open(sys.argv[1], encoding="utf-8") as f:
        data = json.load(f)
    purchases = {}
    if len(sys.argv) > 3:
        with open(sys.argv[3], encoding="utf-8") as f:
            purchases = json.load(f)
    server = Server(("localhost", int(sys.argv[2])), Handler)
    server.centre = Centre(data, purchases)
    print("centre listening", flush=True)
    server.serve_forever()


if __name__ == "__main__":
    main()
