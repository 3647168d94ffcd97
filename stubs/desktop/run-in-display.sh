#!/bin/sh
# Runs a command in a fresh Xvfb display with openbox running (without a window manager
# Form.Activated never fires and SendKeys does nothing), in the environment the program expects.
# Returns the command's exit code. Usage: run-in-display.sh COMMAND [ARGUMENT...]
stubs=$(cd "$(dirname "$0")/.." && pwd)
tmp=$(mktemp -d)
Xvfb -displayfd 3 -screen 0 1280x1024x24 -nolisten tcp 3>"$tmp/display" 2>"$tmp/xvfb.log" &
xvfb=$!
until [ -s "$tmp/display" ]; do kill -0 $xvfb 2>/dev/null || { cat "$tmp/xvfb.log" >&2; exit 1; }; sleep 0.1; done
export DISPLAY=":$(cat "$tmp/display")"
openbox --startup "touch $tmp/openbox" >"$tmp/openbox.log" 2>&1 &
openbox=$!
until [ -e "$tmp/openbox" ]; do kill -0 $openbox 2>/dev/null || { cat "$tmp/openbox.log" >&2; kill $xvfb; exit 1; }; sleep 0.1; done
unset LC_ALL
# Mono's gdiplus goes through gdiplus.c, which leaves no window Graphics for the Finalizer thread to destroy.
gcc -shared -fPIC -O2 -o "$tmp/libgdiplus-stub.so" "$stubs/desktop/gdiplus.c" -Wl,--no-as-needed -l:libgdiplus.so.0 || { kill $openbox $xvfb; exit 1; }
sed "s#target=\"libgdiplus.so.0\"#target=\"$tmp/libgdiplus-stub.so\"#" /etc/mono/config >"$tmp/mono-config"
# A Mono process that crashes ends at once: by default its crash handler starts gdb through fork, which
# waits for good when the crash came from a corrupted heap (the aborting thread holds malloc's lock).
export MONO_CONFIG="$tmp/mono-config" LANG=it_IT.UTF-8 MONO_IOMAP=all ALSA_CONFIG_PATH="$stubs/alsa/null.conf" MONO_DEBUG="${MONO_DEBUG:+$MONO_DEBUG,}no-gdb-backtrace"
"$@"
rc=$?
kill $openbox $xvfb 2>/dev/null
wait
rm -rf "$tmp"
exit $rc
