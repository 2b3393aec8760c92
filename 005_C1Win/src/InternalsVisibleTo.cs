// Lets the tests reach the engine behind the licence check.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("C1Win.Tests")]
