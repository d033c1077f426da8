#!/usr/bin/env bash
# 002's example: starts the SQL Server stand-in, points Misario.INI (beside Misario.Utility.dll) at it and at a
# working folder holding a DP.DAT with a SQL login, then runs Benchmarks.csx with Mono's C# shell.
set -eu
root=$(cd "$(dirname "$0")/../.." && pwd)
dotnet build -v q "$root/002_MisarioPerformanceMonitorSystem/src" >/dev/null
dotnet build -v q "$root/stubs/SqlServer" >/dev/null
bin="$root/002_MisarioPerformanceMonitorSystem/src/bin/Debug/net48"
work=$(mktemp -d)
exec 3< <(exec mono "$root/stubs/SqlServer/bin/Debug/net48/SqlServerStandIn.exe" 0 "$work/db")
server=$!
trap 'kill $server; rm -rf "$work" "$bin/Misario.INI"' EXIT
read -r line <&3
printf '[Environment]\r\nworking=%s\r\nDolDBServer=%s\r\n' "$work" "${line##* }" > "$bin/Misario.INI"
mkdir -p "$work/DPDAT"
cd "$bin"
export MONO_IOMAP=all
printf 'LoadAssembly("Misario.Utility.dll");\nvar d = new Misario.Utility.Crypto.DPDat(); d.User = "perf"; d.Password = "perf"; d.Encrypt();\n' | csharp >/dev/null
csharp "$root/examples/PerformanceMonitor/Benchmarks.csx"
