/*
 * Maps the domain of a service URL to one of three deployed environments and answers
 * per-environment questions about transport and authorization. The constructor classifies the
 * domain once. Id, UseSSL, UseBearerAuthorization and BearerToken all read that stored result.
 * BearerToken picks one of three tokens that are read from process environment variables when the
 * object is built.
 */
using System;
using System.Linq;

namespace DrameTra.RestClient
{
    class APIDeployedEnvironmentDetails
    {
        /// <summary>
        /// Matched as case-sensitive substrings anywhere in the string, so a full URL such as
        /// api.teststage.example/v1 also matches.
        /// </summary>
        private const string URI_TEST_SITE = "teststage.example";
        private const string URI_LIVE_SITE = "production.example";
        
        /// <summary>
        /// Set once by the constructor and never changed afterwards.
        /// </summary>
        private eDeployedEnvironmentId _CurrRunningEnvironment;
        
        // The tokens are settings of the machine the client runs on, not part of the build.
        private string _expectedAuthorizationTokenForAccessDevEnvironment = Environment.GetEnvironmentVariable("DRAMETRA_DEVELOPMENT_AUTH_TOKEN");
        private string _expectedAuthorizationTokenForAccessStagingEnvironment = Environment.GetEnvironmentVariable("DRAMETRA_STAGING_AUTH_TOKEN");
        private string _expectedAuthorizationTokenForAccessLiveEnvironment = Environment.GetEnvironmentVariable("DRAMETRA_LIVE_AUTH_TOKEN");

        public APIDeployedEnvironmentDetails(string DomainName)
        {
            // The test check runs first, so a domain containing both markers is classified as
            // eTest; a null DomainName throws here.
            if (DomainName.Contains(URI_TEST_SITE))
            {
                _CurrRunningEnvironment = eDeployedEnvironmentId.eTest;
                return;
            }

            if (DomainName.Contains(URI_LIVE_SITE))
            {
                _CurrRunningEnvironment = eDeployedEnvironmentId.eLive;
                return;
            }

            // Any domain matching neither marker, such as localhost, falls back to eDev.
            _CurrRunningEnvironment = eDeployedEnvironmentId.eDev;
        }

        public eDeployedEnvironmentId Id()
        {
            return _CurrRunningEnvironment;
        }

        public bool UseSSL()
        {
            // Only eTest turns SSL off; eDev, eLive and any other id return true.
            if (Id() == eDeployedEnvironmentId.eDev)
            {
                return true;
            }

            if (Id() == eDeployedEnvironmentId.eTest)
            {
                return false;
            }

            if (Id() == eDeployedEnvironmentId.eLive)
            {
                return  true;
            }

            return true;
        }

        public bool UseBearerAuthorization()
        {
            // Every branch returns true, so callers always get a bearer token.
            if (Id() == eDeployedEnvironmentId.eDev)
            {
                return true;
            }

            if (Id() == eDeployedEnvironmentId.eTest)
            {
                return true;
            }

            if (Id() == eDeployedEnvironmentId.eLive)
            {
                return true;
            }

            return true;
        }

        public string BearerToken()
        {
            if (UseBearerAuthorization())
            {
                // Each token may be null when its environment variable is not set on the machine.
                if (_CurrRunningEnvironment == eDeployedEnvironmentId.eDev)
                {
                    return _expectedAuthorizationTokenForAccessDevEnvironment;
                }

                if (_CurrRunningEnvironment == eDeployedEnvironmentId.eTest)
                {
                    return _expectedAuthorizationTokenForAccessStagingEnvironment;
                }

                if (_CurrRunningEnvironment == eDeployedEnvironmentId.eLive)
                {
                    return _expectedAuthorizationTokenForAccessLiveEnvironment;
                }

                return "UNKNOWN"; // This code should never be executed.
            }
            else
            {
                return ""; //if we do not use bearer authorization then the BearerToken should be empty
            }
        }
    }
}
