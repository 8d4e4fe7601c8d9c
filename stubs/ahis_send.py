#!/usr/bin/env python3
"""Stand-in for AHIS's command sender: sends one {orcaapi} command to ObneBex by UDP.

    python3 stubs/ahis_send.py taskueqid=1 apireqtype=1 apimethod=GET \
        apicmdurl=/api01rv2/patientgetv2 apicmdopt=?id=1 apixmlupfile=orca

Each NAME=VALUE becomes [#NAME#]=VALUE after {orcaapi}, the form Cls_UdpRcvCmd.Get_SetParamStr
reads; the datagram goes to 127.0.0.1:12021 (--port to change it).
"""
import argparse, socket


def command(pairs):
    return '{orcaapi}' + ''.join('[#%s#]=%s' % tuple(pair.split('=', 1)) for pair in pairs)


def main():
    parser = argparse.ArgumentParser(description='AHIS command sender stand-in')
    parser.add_argument('--port', type=int, default=12021)
    parser.add_argument('pairs', nargs='+', metavar='NAME=VALUE')
    args = parser.parse_args()
    with socket.socket(socket.AF_INET, socket.SOCK_DGRAM) as sock:
        sock.sendto(command(args.pairs).encode('utf-8'), ('127.0.0.1', args.port))


if __name__ == '__main__':
    main()
