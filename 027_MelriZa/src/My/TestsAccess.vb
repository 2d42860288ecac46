' The displays' tests drive its modules and forms, which are Friend.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("MelriZa.Tests")>
