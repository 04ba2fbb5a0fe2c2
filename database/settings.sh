#!/usr/bin/env bash
# The settings an installation writes, pointing at this machine (Mono keeps the registry in files:
# HKLM under /etc/mono/registry when run as root).
set -euo pipefail
base=/var/lib/weldavan
mkdir -p "$base" "$base/WeldaVan/WeldaVan CRM 7/Profiles/Cache"
csharp -e '
Microsoft.Win32.Registry.SetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\pscrm7.exe", "", "/opt/weldavan/pscrm7.exe");
Microsoft.Win32.Registry.SetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "BaseDataPath", "'"$base"'");
Microsoft.Win32.Registry.SetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "ManagementServiceAddress", "http://127.0.0.1:8734/BraberexManagementService.Controller.svc");
Microsoft.Win32.Registry.SetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "ODataApiAddress", "http://localhost:8735/");
Microsoft.Win32.Registry.SetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\WeldaVan", "smtpserver", "localhost");
' >/dev/null
