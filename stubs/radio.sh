#!/usr/bin/env bash
# The stand-in radio's start and stop (no real radio can be attached here), and Mono with a
# stand-in for the cable's modem lines.
#   radio.sh start [PORT] [PASSWORD] [IMAGE]  builds and starts the stand-in (Radio.vb) on a
#       pseudo-terminal linked at PORT (/dev/ttyUSB0); prints the id that stops it
#   radio.sh stop ID
#   radio.sh mono PROGRAM [ARGS]  runs Mono with a config under which SerialPort opens a
#       pseudo-terminal: Mono sets DTR and RTS by an ioctl that a pty refuses, so that call
#       becomes isatty, which succeeds on a terminal (a real port doesn't need this).
set -eu
dir=$(cd "$(dirname "$0")" && pwd)
case "${1:-}" in
start)
    port=${2:-/dev/ttyUSB0} password=${3:-} image=$(realpath -m "${4:-radio.bin}")
    dotnet build "$dir" -v q --nologo >&2
    socat PTY,link="$port",raw,echo=0 SYSTEM:"exec mono \\'$dir/bin/Debug/net48/Radio.exe\\' \\'$password\\' \\'$image\\'" </dev/null >&2 &
    for _ in $(seq 50); do [ -e "$port" ] && break; sleep 0.1; done
    echo $! ;;
stop)
    kill "$2" ;;
mono)
    shift
    config=$(mktemp)
    sed 's|^\(.*<dllmap dll="MonoPosixHelper"\)|<dllmap dll="MonoPosixHelper"><dllentry dll="libc.so.6" name="set_signal" target="isatty"/></dllmap>\n\1|' /etc/mono/config > "$config"
    rc=0
    MONO_CONFIG=$config mono "$@" || rc=$?
    rm -f "$config"
    exit $rc ;;
*)
    sed -n '2,9p' "$0" >&2
    exit 2 ;;
esac
