#!/usr/bin/env bash
# START COMMAND of the program with the CAD host's stand-in. Builds if needed, lays out the
# program's folder run/Prg (the program, its PAM data and the host stand-in Allplan_2022.exe beside
# it), starts the host stand-in (stubs/AllplanHost) on the data root run/data, then runs the program
# in a window, under xvfb-run when there is no display. Arguments go to the host stand-in
# (root=, number=, name=, lang=eng|fra, path=, com=off), except host=none (no host executable
# beside the program) and host=stopped (the host set up, then not running).
set -euo pipefail
cd "$(dirname "$0")/.."
top=$PWD run=$PWD/run host=running args=()
for a in "$@"; do case $a in host=*) host=${a#host=} ;; *) args+=("$a") ;; esac; done

dotnet build ProjectAttributes.slnx -nologo -v q -clp:ErrorsOnly
mkdir -p "$run/Prg" "$run/bin"
cp -r 003_ProjectAttributesManager/src/bin/Debug/net48/. "$run/Prg/"
rm -f "$run"/Prg/Allplan_20*.exe
[ "$host" = none ] || cp -r stubs/AllplanHost/bin/Debug/net48/. "$run/Prg/"
export MONO_IOMAP=all PATH="$top/stubs/bin:$PATH"

# Under Mono a process is named after its executable file, so each program runs through a link to
# the Mono runtime that bears its name: Process.GetProcessesByName then finds it as on Windows.
runtime() { ln -f "$(readlink -f "$(command -v mono)")" "$run/bin/$1" 2>/dev/null || cp -f "$(readlink -f "$(command -v mono)")" "$run/bin/$1"; echo "$run/bin/$1"; }

if [ "$host" != none ]; then
  rm -f "$run/host.log"
  "$(runtime Allplan_2022)" "$run/Prg/Allplan_2022.exe" root="$run/data" "${args[@]}" > "$run/host.log" &
  hostpid=$!
  trap 'kill $hostpid 2>/dev/null || true' EXIT
  # The host stand-in prints its line once its setup is done.
  for _ in $(seq 100); do grep -qs running "$run/host.log" && break; sleep 0.2; done
  cat "$run/host.log"
  [ "$host" = stopped ] && kill $hostpid && wait $hostpid 2>/dev/null || true
fi

# Native calls get the program's Windows paths as they are (Image.FromFile of the customisation
# logo, Std\PAM\PAMCUST\<logo>): each file of Std/PAM/PAMCUST is also linked under that name.
for f in "$run"/data/Std/PAM/PAMCUST/*; do
  [ -f "$f" ] && ln -sf "$f" "$run/data/Std\\PAM\\PAMCUST\\${f##*/}"
done

pam=$(runtime ProjectAttributesManager)
if [ -n "${DISPLAY:-}" ]; then "$pam" "$run/Prg/ProjectAttributesManager.exe"
else xvfb-run -a -s "-screen 0 1280x1600x24" "$pam" "$run/Prg/ProjectAttributesManager.exe"; fi
