' Stand-in for Interop.CDO (COM, Collaboration Data Objects). DynamicTag adds bin/Interop.CDO.dll to every
' tag compile; no code uses a CDO type, so the assembly holds none.
