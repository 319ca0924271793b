@echo off
rem Installs the service LIMAksDokGenkendelse through its ProjectInstaller with the framework's
rem InstallUtil and starts it. Run as administrator from the folder of LIMAksDokGenkendelseService.exe.
cd /d "%~dp0"
"%WINDIR%\Microsoft.NET\Framework\v4.0.30319\InstallUtil.exe" LIMAksDokGenkendelseService.exe
net start LIMAksDokGenkendelse
