#!/bin/sh
# Stand-in for the add-in's InstallSVC.bat, which on Windows registers and starts svc_EmailCSV.
# The setup program starts it in the run folder's C:/DorroTo\ folder; it starts the service
# under mono-service with its lock file named svc_EmailCSV in the services folder that the WMI
# stand-in (GetObject.vb) reads, and waits until the service runs, as net start does.
cd ../..
# InstallUtil fails on a missing EmailCSV.exe, and nothing is started.
[ -e 'C:\DorroTo\EmailCSV.exe' ] || exit 1
mkdir -p /tmp/mono-services
mono-service -l:/tmp/mono-services/svc_EmailCSV -d:"$PWD" 'C:\DorroTo\EmailCSV.exe'
for i in $(seq 50); do [ -s /tmp/mono-services/svc_EmailCSV ] && exit 0; sleep 0.2; done
exit 1
