; Placeholder for the Acc.ahk AutoHotkey library: the AutoHotkey stand-in (Hosts) reads the scripts itself.
