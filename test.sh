#!/bin/sh
# Builds every project and runs every test suite (VB tests under Mono + Xvfb, C# tests on .NET).
set -e
cd "$(dirname "$0")"
export MONO_IOMAP=all
NUNIT="$HOME/.nuget/packages/nunit.consolerunner/3.16.3/tools/nunit3-console.exe"
status=0
for t in 001_TurnOffAutoRun/tests/TurnOffAutoRun.Tests 002_USBBackup/tests/AutoUSBBackup.Tests; do
  dotnet build -nologo -v q "$t.vbproj"
  dir=$(dirname "$t")
  xvfb-run -a mono "$NUNIT" "$dir/bin/Debug/net48/$(basename "$t").dll" --noresult || status=1
done
dotnet build -nologo -v q 002_USBBackup/cs/UsbBackup.csproj
dotnet test -nologo 002_USBBackup/cs.tests/UsbBackup.Tests.csproj || status=1
exit $status
