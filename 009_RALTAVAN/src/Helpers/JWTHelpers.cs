/*
 * Validates JWTs signed with a symmetric key taken from a machine-level environment variable, and
 * flattens a token's claims into a JSON object. ValidateToken and GetPayloadFromJWT share no
 * state, so callers run validation first.
 */
using System;
using System.Collections.Generic;
using System.IdentityModel.Tokens.Jwt;
using System.Linq;
using System.Security.Claims;
using System.Text;
using Microsoft.IdentityModel.Tokens;
using Newtonsoft.Json;
using RALTAVAN.BusinessEntity;

namespace RALTAVAN.Helpers
{
    public class JWTHelpers
    {
        public string SecretNameSelger { get => Environment.GetEnvironmentVariable("BRAVEZO_SELGER_SECRET", EnvironmentVariableTarget.Machine); }
        public string SecretNameAuth { get => Environment.GetEnvironmentVariable("BRAVEZO_AUTH_SECRET", EnvironmentVariableTarget.Machine); }

        /// <summary>
        /// Claims whose payload value is a JSON array arrive as one claim per element; they are
        /// regrouped so that, for roles ["a","b"], the result holds roles as the array ["a","b"],
        /// added only on the first matching claim.
        /// </summary>
        public string GetPayloadFromJWT(string source)
        {
            var jwt   = new JwtSecurityTokenHandler().ReadJwtToken(source);
            var claims = new Dictionary<string,object>();
            foreach (var item in jwt.Claims)
            {
                if (jwt.Payload.FirstOrDefault(x => x.Key == item.Type).Value.GetType().Name == "JArray")
                {
                    if (!claims.Any(x => x.Key == item.Type))
                    {
                        claims.Add(item.Type, jwt.Claims.Where(x => x.Type == item.Type).Select(x=> x.Value).ToArray());
                    }
                }
                else
                {
                    claims.Add(item.Type, item.Value);
                }
            }
            return JsonConvert.SerializeObject(claims);
        }

        public void ValidateToken<T>(string authToken, string environment)
        {
            try
            {
                // A null environment picks the auth or selger secret by the type argument;
                // otherwise environment names the machine variable that holds the key.
                var secretName = environment is null ? typeof(T).Equals(typeof(AuthEntity)) ? SecretNameAuth : SecretNameSelger : Environment.GetEnvironmentVariable(environment, EnvironmentVariableTarget.Machine);
                {
                    var tokenHandler = new JwtSecurityTokenHandler();
                    
                    // Only the signature and lifetime are checked; issuer and audience are
                    // accepted as they come.
                    tokenHandler.ValidateToken(authToken, new TokenValidationParameters()
                    {
                        ValidateLifetime = true,
                        ValidateAudience = false,
                        ValidateIssuer = false,
                        IssuerSigningKey = new SymmetricSecurityKey(Encoding.UTF8.GetBytes(secretName))
                    }, out SecurityToken vToken);
                }

            }
            catch (Exception ex)
            {
                // Every failure, including a missing secret variable, surfaces as a generic
                // exception carrying the original message.
                throw new Exception("Invalid Token - ex: " + ex.Message);
            }
        }
    }
}
