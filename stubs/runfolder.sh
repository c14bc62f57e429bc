#!/usr/bin/env bash
# Lays out, in the folder given, the plain file names that the programs' Windows paths become
# here (a backslash is no separator), so that the setup program and the service run unchanged
# with that folder as their working directory. Builds what it places.
set -euo pipefail
stubs=$(cd "$(dirname "$0")" && pwd)
repo=$(dirname "$stubs")
mkdir -p "$1"
run=$(cd "$1" && pwd)

build() { dotnet build -c Release -nologo -v q "$@" >&2; }
build "$repo/002_EmailCSV/src"
build "$repo/001_SetupScheduledReportsONLY/src"
build "$stubs/WebLink"
build "$stubs/WebLink" -p:Version=3.0.0.0 -p:OutputPath=bin/old/ -p:IntermediateOutputPath=obj/old/

cd "$run"
# The service and the setup program, with their DLLs beside them.
cp "$repo"/002_EmailCSV/src/bin/Release/net48/*.dll .
cp "$repo"/001_SetupScheduledReportsONLY/src/bin/Release/net48/*.dll "$repo"/001_SetupScheduledReportsONLY/src/bin/Release/net48/SetupScheduledReportsONLY.exe* .
cp "$repo/002_EmailCSV/src/bin/Release/net48/EmailCSV.exe" 'C:\DorroTo\EmailCSV.exe'
cp "$repo/002_EmailCSV/src/bin/Release/net48/EmailCSV.exe.config" 'C:\DorroTo\EmailCSV.exe.config'
cp "$repo/002_EmailCSV/src/InstallSVC.bat" 'C:\DorroTo\InstallSVC.bat'
# WebLink older than 3.1.1 where the setup checks it, and the bundled 3.1.1.3 it upgrades to.
cp "$stubs/WebLink/bin/old/WebLink.exe" 'C:\DorroTo\WebLink.exe'
cp "$stubs/WebLink/bin/Release/net48/WebLink.exe" 'C:\DorroTo\EmailCSV\WebLink.exe'
cp "$repo/002_EmailCSV/src/ScheduledReports.web" 'C:\DorroTo\EmailCSV\ScheduledReports.web'
printf 'Reports=1\r\n' > 'C:\DorroTo\WebLink\System.3\_weblink.opt'
# 7-Zip's command line where the setup looks for 7za.exe.
ln -sf "$(command -v 7za)" 'C:\Program Files\7-Zip\7za.exe'
# Process.Start with UseShellExecute turns each backslash into a slash and keeps the quote
# marks that the setup puts around a program's name: these names are what it starts.
mkdir -p C:/DorroTo/Firebird_2_0/bin 'C:\DorroTo/Firebird_2_0/bin' '""C:/DorroTo/Firebird_2_0/bin'
ln -sf "$stubs/isql.exe" 'C:\DorroTo\Firebird_2_0\bin\isql.exe'
ln -sf "$stubs/isql.exe" '""C:/DorroTo/Firebird_2_0/bin/isql.exe""'
cp "$repo"/001_SetupScheduledReportsONLY/src/*_ZALDETIA.sql C:/DorroTo/Firebird_2_0/bin/
# InstallSVC.bat is started in C:\DorroTo\, which Mono makes C:/DorroTo\ here (only its
# first backslash turns into a slash).
ln -sf "$stubs/InstallSVC.bat" '""C:/DorroTo/InstallSVC.bat""'
mkdir -p 'C:/DorroTo\'
# The service's auto-start, Process.Start("C:\DorroTo\WebLink.exe"), has Mono drop the drive
# letter and start /DorroTo/WebLink.exe, in the working directory; and the service finds WebLink
# by process name, which Mono takes from the running binary's file name. So /DorroTo is this
# folder's C:/DorroTo, and WebLink.exe there is the stand-in bundled with the runtime into one
# native program, which runs under that name.
mkbundle --simple "$stubs/WebLink/bin/Release/net48/WebLink.exe" -o C:/DorroTo/WebLink.exe \
    --machine-config /etc/mono/4.5/machine.config --config /etc/mono/config -L /usr/lib/mono/4.5 >/dev/null
ln -sfn "$run/C:/DorroTo" /DorroTo
