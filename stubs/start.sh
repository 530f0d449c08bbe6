#!/bin/bash
# Stands in for IIS: sets up (stubs/setup.sh), then serves src/ with fastcgi-mono-server4 behind nginx on 127.0.0.1:8080.
set -e
bash "$(dirname "$0")/setup.sh"
cd "$(dirname "$0")/../src"
nginx -c "$PWD/../stubs/nginx.conf"
MONO_IOMAP=all exec fastcgi-mono-server4 /applications=/:"$PWD" /socket=tcp:127.0.0.1:9000
