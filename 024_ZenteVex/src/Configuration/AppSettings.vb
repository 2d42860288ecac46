' Exposes two public module-level fields shared program-wide: a Double and a Boolean.
Namespace Configuration

Module AppSettings

#Region "Variables"

  Public ScaleFactor             As Double
  Public EnableLogging           As Boolean

#End Region

End Module

End Namespace
