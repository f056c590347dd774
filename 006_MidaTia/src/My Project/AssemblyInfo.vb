<Assembly: System.Runtime.CompilerServices.InternalsVisibleTo("MidaTia.Tests")>
