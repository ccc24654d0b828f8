' The engine's tests reach its Friend types (timers, filters, loggers).
<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("nsEngine.Tests")>
