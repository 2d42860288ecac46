' The editor's modules are Friend; its tests reach them.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("DalmeTra.Tests")>
