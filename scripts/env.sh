# Sourced by start.sh, tests/run and .ci/run: what a run of NorvoVex needs on this machine.
# Paths in the program are written with backslashes; Mono maps them.
export MONO_IOMAP=all
root=$(cd "$(dirname "${BASH_SOURCE[0]}")/.." && pwd)
# The print preview needs a printer: CUPS with its PDF printer (see TOOLCHAIN.md).
if ! lpstat -p PDF >/dev/null 2>&1; then
  pgrep -x cupsd >/dev/null || /usr/sbin/cupsd </dev/null >/dev/null 2>&1
  for i in $(seq 20); do lpstat -r >/dev/null 2>&1 && break; sleep 0.5; done
  lpadmin -p PDF -E -v cups-pdf:/ -m lsb/usr/cups-pdf/CUPS-PDF_opt.ppd && lpadmin -d PDF
fi
# The question and announcement server's stand-in on 127.0.0.1:2121 (stubs/ftp).
if ! (exec 3<>/dev/tcp/127.0.0.1/2121) 2>/dev/null; then
  setsid bash "$root/stubs/ftp/start.sh" 2121 </dev/null >/dev/null 2>&1 &
  for i in $(seq 20); do (exec 3<>/dev/tcp/127.0.0.1/2121) 2>/dev/null && break; sleep 0.5; done
fi
