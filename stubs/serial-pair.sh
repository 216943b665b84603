#!/bin/sh
# Stand-in for a serial cable: a socat null-modem pair of ptys whose ends are the links
# NAME and NAMEb in the current folder (Mono's SerialPort opens the relative name NAME, e.g. COM11).
# Also builds the pty ioctl shim to stubs/bin/ptyshim.so; run the program that opens the port
# with LD_PRELOAD=<that path>. Usage: stubs/serial-pair.sh COM11   (Ctrl+C or kill ends the pair)
here=$(cd "$(dirname "$0")" && pwd)
mkdir -p "$here/bin"
[ -f "$here/bin/ptyshim.so" ] || gcc -shared -fPIC -o "$here/bin/ptyshim.so" "$here/ptyshim.c" -ldl || exit 1
name=${1:-COM11}
exec socat pty,link="$name",raw,echo=0 pty,link="${name}b",raw,echo=0
