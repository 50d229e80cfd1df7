/*
 * Holds the RSA public key, in .NET XML key form, that LicenseClient passes to the licensing host.
 */
namespace StratNav
{
    public class Constants
    {
        public const string PublicLicenseApiKey = @"<RSAKeyValue><Modulus>qYDVRvRuJXqe2r10AJQSDlH0ej+0AFI5SBHa91OCawZ/YHwAIRYKrew22g0Wo9Km5YeMo0hq4iCi5S2F9mCGC7CRrU3Qwj5EQ9O7t2aPAND5s7lcnHsLX9uWWh5sfJ7EHd+cWKYM56gtsYLP/xchmkyG5om9rCp7G8G0oIUZzpE=</Modulus><Exponent>AQAB</Exponent></RSAKeyValue>";
    }
}
