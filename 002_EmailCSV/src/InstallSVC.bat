@echo off
rem Registers EmailCSV.exe as the svc_EmailCSV service through the framework's InstallUtil,
rem which runs its ProjectInstaller, then starts the service.
cd /d "%~dp0"
"%WINDIR%\Microsoft.NET\Framework\v4.0.30319\InstallUtil.exe" EmailCSV.exe
net start svc_EmailCSV
