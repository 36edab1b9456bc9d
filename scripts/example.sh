#!/usr/bin/env bash
# Builds, starts the stand-in on a fresh database (scripts/setup.sh) and runs the example under Mono.
set -euo pipefail
cd "$(dirname "$0")/.."
bash scripts/setup.sh
mkdir -p build/mail
mono examples/Example/bin/Debug/Example.exe
