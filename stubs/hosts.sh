#!/bin/sh
# Stand-ins for the Windows hosts that WrapperTest's checks use. Prepares them afresh, then runs
# the given command in WrapperTest's working folder, WrapperTest/bin:
# - Windows event log: Mono's file-based event log in bin/eventlog, holding the three standard
#   logs Application, Security and System.
# - Windows Calculator: Debian's xcalc copied in as calc.exe, with Calc.exe linked to it.
# - IIS web root c:\inetpub\wwwroot: an empty folder that MONO_IOMAP=all maps that path to.
set -e
cd "$(dirname "$0")/../WrapperTest/bin"
export MONO_IOMAP=all MONO_EVENTLOG_TYPE="local:$PWD/eventlog"
rm -rf eventlog c:
mkdir -p eventlog/Application eventlog/Security eventlog/System c:/inetpub/wwwroot
cp /usr/bin/xcalc calc.exe
ln -sf calc.exe Calc.exe
exec "$@"
