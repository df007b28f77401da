using System.Runtime.CompilerServices;

// The tests reach the ticket encryption (Token) and other internal members.
[assembly: InternalsVisibleTo("Connectivity.Core.Tests")]
