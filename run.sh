#!/bin/sh
# Starts a program with its stand-ins from stubs/ (build first with ./build.sh):
#   ./run.sh install [ranger_tunnel|lightcurtain_tunnel]  the install program, with the tunnel
#                         stand-in in the foreground (type "help" there: "box L W H" passes a box)
#   ./run.sh viewer       the camera image viewer (the camera stand-in runs in-process)
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
: "${CAMERA_TARGET_DISTANCE_FILE:=${TMPDIR:-/tmp}/camera_target_distance.txt}"
export CAMERA_TARGET_DISTANCE_FILE
case "$1" in
install)
    EXE=ZALDETIAAV6010/src/bin/Debug/AV6010Install.exe
    # The tunnel's address is a setting of the program: point it at this machine.
    sed -i '/name="TunnelIPAddress"/,/<\/value>/s#<value>.*</value>#<value>127.0.0.1</value>#' "$EXE.config"
    mono "$EXE" &
    exec /usr/bin/python3 stubs/tunnel/tunnel_standin.py "${2:-ranger_tunnel}" ;;
viewer)
    exec mono CameraImageViewer/src/bin/Debug/CameraImageViewer.exe ;;
*)
    sed -n '2,6p' "$0"; exit 2 ;;
esac
