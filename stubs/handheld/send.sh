#!/usr/bin/env bash
# Stand-in for the handheld terminal and its cable (not the real device): sends files the way the
# handheld does, by YMODEM (Debian's lrzsz, 1K blocks), on the handheld's end of the cable.
#   bash stubs/handheld/send.sh <port: 1 or COM1> <folder the program runs from> <files...>
# Starts the cable (env.sh) if it is not running; then sz waits for the program's 'C' (F11) and
# sends the files under their names without folder, e.g. Ht.dat, Uri.dat. Exits with sz's status.
# What the program sent while no handheld listened (its 'C' every 10 s, CANs) stays queued in the
# pseudo-terminal, so it is read away first; sz would take an old 'C' for the start.
set -e
. "$(dirname "$0")/env.sh"
handheld_pair "$1" "$2"
dev=$2/COM${1#COM}.handheld
shift 2
timeout 0.3 cat "$dev" >/dev/null || true
exec sz --ymodem -k "$@" <"$dev" >"$dev"
