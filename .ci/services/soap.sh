#!/usr/bin/env bash
# SOAP services stand-in (stubs/SoapServices) on 127.0.0.1:8089, answering from tests/data/soap/.
set -e
root=$(cd "$(dirname "$0")/../.." && pwd)
up() { (exec 3<>/dev/tcp/127.0.0.1/8089) 2>/dev/null; }
if ! up; then
  dotnet build "$root/stubs/SoapServices/SoapServices.csproj" -nologo -v q >/dev/null
  MONO_IOMAP=all setsid nohup mono "$root/host/bin/SoapServices.exe" "$root/tests/data/soap" >/var/tmp/backoffice-soap.log 2>&1 < /dev/null &
  for _ in $(seq 60); do up && break; sleep 0.5; done
  up || { cat /var/tmp/backoffice-soap.log; exit 1; }
fi
echo "soap: ready on 127.0.0.1:8089"
