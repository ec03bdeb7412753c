#!/usr/bin/env python3
# Sample data for SyncComuniAceSqlCE (no stand-in for outside code: a try's settings and archives).
# Writes EC700.ini [PERCORSI] ARCHIVIUT and EcArch.ini [PERCORSI] ARCHDITTEUT where EcSystem looks
# for bare INI names (${XDG_CONFIG_HOME:-~/.config}/Windows), and the two archives as SQLite files
# (the OLE DB stand-in opens them): <folder>/EC700/UsFile.data with four municipalities and
# <folder>/Ditte/UsClima.sdf with one of them already present. Usage: make-sample.py [folder]
import os, sqlite3, sys

root = os.path.abspath(sys.argv[1] if len(sys.argv) > 1 else os.path.expanduser("~/SyncComuni-sample"))
cfg = os.path.join(os.environ.get("XDG_CONFIG_HOME") or os.path.expanduser("~/.config"), "Windows")
cols = "Comune TEXT, Provincia TEXT, Altitudine INTEGER, GradiGiorno INTEGER, Zona TEXT"
rows = [("Bergamo", "BG", 249, 2533, "E"), ("Brescia", "BS", 149, 2410, "E"),
        ("Como", "CO", 201, 2228, "E"), ("Sondrio", "SO", 307, 2755, "F")]
for sub, name, data in (("EC700", "UsFile.data", rows), ("Ditte", "UsClima.sdf", [("Brescia", "BS", 150, 2400, "E")])):
    os.makedirs(os.path.join(root, sub), exist_ok=True)
    path = os.path.join(root, sub, name)
    if os.path.exists(path):
        os.remove(path)
    with sqlite3.connect(path) as db:
        db.execute("CREATE TABLE Comuni (%s)" % cols)
        db.executemany("INSERT INTO Comuni VALUES (?, ?, ?, ?, ?)", data)
    db.close()
os.makedirs(cfg, exist_ok=True)
for ini, key, sub in (("EC700.ini", "ARCHIVIUT", "EC700"), ("EcArch.ini", "ARCHDITTEUT", "Ditte")):
    with open(os.path.join(cfg, ini), "w", newline="\r\n") as f:
        f.write("[PERCORSI]\n%s=%s\n" % (key, os.path.join(root, sub)))
print("INI files in %s, archives in %s" % (cfg, root))
