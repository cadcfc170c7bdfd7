using System.Runtime.CompilerServices;

// The tests reach the add-in's internal pattern database and settings.
[assembly: InternalsVisibleTo("216_Signals.Tests")]
