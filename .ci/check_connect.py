#!/usr/bin/env python3
"""Compares the Connect that the markup compiler generates from MainWindow.xaml
(obj/<config>/net48/MainWindow.g.vb) with the one kept in MainWindow.Connect.vb:
for each connection id, the element type, the field and the handlers must be the same."""
import glob, re, sys

def connect(path):
    s = open(path, encoding="utf-8-sig").read()
    i = s.index("Connect(ByVal connectionId")
    j = s.index("_contentLoaded = true", i)
    parts = re.split(r"If \(connectionId = (\d+)\) Then", s[i:j])
    ids = {}
    for k in range(1, len(parts), 2):
        b = parts[k + 1]
        types = set(re.findall(r"CType\(target,\s*([\w.]+)\)", b))
        fields = tuple(re.findall(r"Me\.(\S+) = CType\(target", b))
        handlers = tuple(sorted(re.findall(r"\.(\w+), New [\w.]+\(AddressOf Me\.(\S+?)\)", b)))
        ids[int(parts[k])] = (tuple(sorted(types)), fields, handlers)
    return ids

src = sys.argv[1] if len(sys.argv) > 1 else "001_WpfApp1026/src"
generated = glob.glob(f"{src}/obj/*/net48/MainWindow.g.vb")
if not generated:
    sys.exit("MainWindow.g.vb not found: build the program first")
kept = connect(f"{src}/MainWindow.Connect.vb")
bad = 0
for g in generated:
    made = connect(g)
    for cid in sorted(set(kept) | set(made)):
        if kept.get(cid) != made.get(cid):
            bad += 1
            print(f"{g}: id {cid}: MainWindow.Connect {kept.get(cid)} / markup {made.get(cid)}")
print(f"Connect: {len(kept)} ids in MainWindow.Connect.vb, {bad} differ from the markup")
sys.exit(1 if bad else 0)
