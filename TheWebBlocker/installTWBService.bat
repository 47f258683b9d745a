@echo off
rem Installs the Web Blocker service from this program's folder and starts it.
cd /d "%~dp0"
"%windir%\Microsoft.NET\Framework\v4.0.30319\InstallUtil.exe" TWBService.exe
net start "Web Blocker Service"
