; Placeholder for the UIA.ahk AutoHotkey library: the AutoHotkey stand-in (Hosts) reads the scripts itself.
