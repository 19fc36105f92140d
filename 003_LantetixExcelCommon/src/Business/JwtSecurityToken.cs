namespace Lantetix.Excel.Common.Business
{
    /// <summary>
    /// A JSON web token read from its compact form, as the engine's login receives it.
    /// </summary>
    public class JwtSecurityToken : System.IdentityModel.Tokens.Jwt.JwtSecurityToken
    {
        public JwtSecurityToken(string jwtEncodedString) : base(jwtEncodedString)
        {
        }
    }
}
