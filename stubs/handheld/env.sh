# Stand-in for the handheld terminal and its cable (not the real device). To be sourced:
#   . stubs/handheld/env.sh; handheld_env <folder the program runs from> [port]
# handheld_env writes <folder>/mono.config and exports MONO_CONFIG to it, then starts the cable for
# the port (default: XmlPort of <folder>/INI/Handy_B.xml). send.sh uses handheld_pair.

# The cable: a socat pseudo-terminal pair. Mono opens the port name as a path from the working
# folder (COM1 stays COM1), so the program's end is the link <folder>/COM<n>; the handheld's end is
# <folder>/COM<n>.handheld. Started once; the pid is kept in <folder>/COM<n>.socat.pid.
handheld_pair() {  # <port: 1 or COM1> <folder>
  local com=COM${1#COM} dir=$2 i
  if kill -0 "$(cat "$dir/$com.socat.pid" 2>/dev/null)" 2>/dev/null && [ -e "$dir/$com" ]; then return 0; fi
  rm -f "$dir/$com" "$dir/$com.handheld"
  # (it keeps no descriptor of its caller open, such as a lock the caller holds)
  nohup socat pty,rawer,link="$dir/$com" pty,rawer,link="$dir/$com.handheld" </dev/null >/dev/null 2>&1 3>&- 4>&- 5>&- 6>&- 7>&- 8>&- 9>&- &
  echo $! > "$dir/$com.socat.pid"
  for i in $(seq 50); do [ -e "$dir/$com" ] && [ -e "$dir/$com.handheld" ] && return 0; sleep 0.1; done
  echo "handheld: socat did not make $dir/$com" >&2; return 1
}

# A pseudo-terminal has no modem lines: Mono's set_signal (DTR/RTS, TIOCMGET) fails with ENOTTY
# and the port does not open. The machine's /etc/mono/config gets one dllmap that sends set_signal
# to libc's isatty, which returns 1 (not -1, so success) for the port. It must come before the
# MonoPosixHelper dllmap: Mono takes the target library of the first matching entry in reverse
# file order, and a later entry would move every MonoPosixHelper function to libc.
handheld_env() {  # <folder> [port]
  sed 's#^\(\s*\)<dllmap dll="MonoPosixHelper"#\1<dllmap dll="MonoPosixHelper" os="!windows"><dllentry dll="libc.so.6" name="set_signal" target="isatty"/></dllmap>\n&#' \
    /etc/mono/config > "$1/mono.config"
  export MONO_CONFIG=$1/mono.config
  handheld_pair "${2:-$(sed -n 's#.*<XmlPort>\(.*\)</XmlPort>.*#\1#p' "$1/INI/Handy_B.xml")}" "$1"
}
