#!/bin/bash
# Starts the example site on http://127.0.0.1:8090/: the Wdb stand-in (when there), fastcgi-mono-server4 and nginx.
# With a command after it (bash example/start.sh dotnet test tests/Tests.vbproj) it runs that command against the
# site and stops the servers; without, it serves until Ctrl-C.
set -e
cd "$(dirname "$0")/.."
export MONO_IOMAP=all
dotnet build -nologo -v q -clp:ErrorsOnly example/Handler/Handler.vbproj
[ -f stubs/Wdb/Wdb.vbproj ] && dotnet build -nologo -v q -clp:ErrorsOnly stubs/Wdb/Wdb.vbproj
run=$(mktemp -d)
ln -s "$PWD/example" "$run/site"
pids=()
trap 'kill "${pids[@]}" 2>/dev/null; wait; rm -rf "$run"' EXIT
wdb=stubs/Wdb/bin/Debug/net48/Wdb.exe
if [ -f $wdb ]; then mono $wdb >"$run/wdb.log" 2>&1 & pids+=($!); fi
fastcgi-mono-server4 /applications=/:"$PWD/example" /socket=tcp:127.0.0.1:8092 >"$run/fastcgi.log" 2>&1 & pids+=($!)
nginx -p "$run/" -c "$PWD/example/nginx.conf" -e "$run/error.log" -g 'daemon off;' & pids+=($!)
for i in $(seq 60); do
    sleep 1
    kill -0 "${pids[@]}" 2>/dev/null && [ $i -lt 60 ] || { cat "$run"/*.log; exit 1; }
    curl -sf -d '{}' http://127.0.0.1:8090/Services/dllDomainService.svc/GetUserIsLogged >/dev/null && break
done
echo "Site at http://127.0.0.1:8090/"
if [ $# -gt 0 ]; then "$@"; else wait; fi
