#!/usr/bin/env bash
# The settings an installation writes, pointing at this machine. Mono keeps the registry in files
# (HKLM under /etc/mono/registry/LocalMachine, one values.xml a key, key names lower-cased); the
# values are merged into those files.
set -euo pipefail
base=/var/lib/weldavan
SUDO=""; [ "$(id -u)" = 0 ] || SUDO=sudo
$SUDO mkdir -p "$base" "$base/WeldaVan/WeldaVan CRM 7/Profiles/Cache"
$SUDO python3 - "$base" <<'PY'
import os, sys
from xml.sax.saxutils import escape, quoteattr
import xml.etree.ElementTree as ET
root = "/etc/mono/registry/LocalMachine"
settings = [
    (r"SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\pscrm7.exe", "", "/opt/weldavan/pscrm7.exe"),
    (r"SOFTWARE\WeldaVan", "BaseDataPath", sys.argv[1]),
    (r"SOFTWARE\WeldaVan", "ManagementServiceAddress", "http://127.0.0.1:8734/BraberexManagementService.Controller.svc"),
    (r"SOFTWARE\WeldaVan", "ODataApiAddress", "http://localhost:8735/"),
    (r"SOFTWARE\WeldaVan", "smtpserver", "localhost"),
]
for key, name, value in settings:
    d = os.path.join(root, *key.lower().split("\\"))
    os.makedirs(d, exist_ok=True)
    f = os.path.join(d, "values.xml")
    values = []
    if os.path.exists(f):
        values = [(v.get("name"), v.get("type"), v.text or "") for v in ET.parse(f).getroot()]
    values = [v for v in values if v[0] != name] + [(name, "string", value)]
    with open(f, "w") as out:
        out.write("<values>\n")
        for n, t, text in values:
            out.write("<value name=%s\ntype=%s>%s</value>\n" % (quoteattr(n), quoteattr(t), escape(text)))
        out.write("</values>")
PY
# The services key Windows always has (027's ServiceManager lists the schedule services under it).
$SUDO mkdir -p /etc/mono/registry/LocalMachine/system/currentcontrolset/services
# The hosted queuing manager (message sender) is reached by name, queuingmanager.<EnvironmentDomain>; with the
# domain localhost:8736 that name is this machine's (stubs/WeldaVan.MessageSenderService listens there).
grep -q "queuingmanager.localhost" /etc/hosts || echo "127.0.0.1 queuingmanager.localhost" >> /etc/hosts
