' The ASAP3 server's tests drive its modules and forms, which are Friend.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("ECTASAP3.Tests")>
