#!/usr/bin/env bash
# Builds the board, lays out a run folder (run/, outside git's view) with Debian's qpdf where the
# code looks for it, serves the JMA feed stand-in on 127.0.0.1 and starts the stand-in Excel on the
# board. Type the stand-in Excel's commands (README) at its input; `close` ends it.
set -euo pipefail
cd "$(dirname "$0")"
dotnet build src -v q -nologo >&2
mkdir -p run/bin/qpdf
[ -f run/Board.xml ] || cp src/Board.xml run/
ln -sf "$(command -v qpdf)" run/bin/qpdf/qpdf.exe
port=${JMA_PORT:-8765}
python3 -m http.server "$port" --bind 127.0.0.1 --directory stubs/jma >/dev/null 2>&1 &
feed=$!
trap 'kill $feed' EXIT
export JMA_FEED_URL="http://127.0.0.1:$port/regular.xml" MONO_IOMAP=all
mono stubs/Office/bin/Debug/net48/Office.exe run/Board.xml src/bin/Debug/net48/part.dll
