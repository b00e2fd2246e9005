#!/usr/bin/env bash
# bash run.sh test   builds every part and runs all the tests.
# bash run.sh start  starts the whole program: the stand-in Chainsaw bot with the three plugins,
#                    reading chat lines from the terminal until the end of input (Ctrl+D).
# Both install the Debian packages they need when missing, build the solution and start the host:
# nginx on localhost:8087 in front of fastcgi-mono-server4, serving the Chainsaw web service at
# /chainsaw/service.asmx and the stand-in SOAP services under /stubs/. They stop it on the way out.
set -euo pipefail
cd "$(dirname "$0")"
root=$PWD
run=$root/.host

need=()
for package in mono-complete mono-fastcgi-server4 nginx-light; do
    dpkg -s "$package" >/dev/null 2>&1 || need+=("$package")
done
if [ ${#need[@]} -gt 0 ]; then
    apt-get update
    DEBIAN_FRONTEND=noninteractive apt-get install -y "${need[@]}"
fi

dotnet build Chainsaw.slnx

stop_host() {
    [ -f "$run/nginx.pid" ] && nginx -p "$run/" -e "$run/error.log" -c "$root/host/nginx.conf" -s stop || true
    [ -f "$run/fastcgi.pid" ] && kill "$(cat "$run/fastcgi.pid")" 2>/dev/null || true
    rm -f "$run/fastcgi.pid"
}
stop_host
mkdir -p "$run/tmp"
fastcgi-mono-server4 /applications=/chainsaw:"$root/src/Chainsaw",/stubs:"$root/stubs/services" \
    /socket=tcp:127.0.0.1:9087 >"$run/fastcgi.log" 2>&1 &
echo $! >"$run/fastcgi.pid"
trap stop_host EXIT
nginx -p "$run/" -e "$run/error.log" -c "$root/host/nginx.conf"
for _ in $(seq 100); do
    (echo >/dev/tcp/127.0.0.1/9087) 2>/dev/null && break
    sleep 0.2
done

case "${1:-}" in
    test)
        dotnet test Chainsaw.slnx --no-build
        ;;
    start)
        mono stubs/ChainsawBot/bin/Debug/net48/ChainsawBot.exe src/Whois/bin/Debug/net48/Whois.dll \
            src/Horoscope/bin/Debug/net48/Horoscope.dll src/QueryGameServer/bin/Debug/net48/QueryGameServer.dll
        ;;
    *)
        echo "usage: bash run.sh test|start" >&2
        exit 2
        ;;
esac
