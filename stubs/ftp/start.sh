#!/usr/bin/env bash
# FTP server stand-in for NorvoVex's question and announcement server (EnumFtpConnectTo.BrideRexCom):
# serves stubs/ftp/root read-only to anonymous users on 127.0.0.1, port $1 (default 2121, the
# program's SettingsQues FtpPort), with Debian's python3-pyftpdlib.
set -e
here=$(cd "$(dirname "$0")" && pwd)
/usr/bin/python3 -c 'import pyftpdlib' 2>/dev/null || DEBIAN_FRONTEND=noninteractive apt-get install -y --no-install-recommends python3-pyftpdlib >/dev/null
exec /usr/bin/python3 -m pyftpdlib -i 127.0.0.1 -p "${1:-2121}" -d "$here/root"
