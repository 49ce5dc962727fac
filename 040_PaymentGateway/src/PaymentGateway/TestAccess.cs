// Lets tests/040_PaymentGateway.Tests reach the internal engine.
[assembly: System.Runtime.CompilerServices.InternalsVisibleTo("PaymentGateway.Tests")]
