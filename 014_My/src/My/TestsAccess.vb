' The compare tool's tests drive its modules and forms, which are Friend.
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("BelnoNor.Tests")>
