/*
 * Names three deployment environments as enum values.
 */
using System.Runtime.Serialization.Json;

namespace DrameTra.RestClient
{
    public enum eDeployedEnvironmentId
    {
        /// <summary>
        /// Members get implicit values 0, 1 and 2 in declaration order.
        /// </summary>
        eDev,
        eTest,
        eLive
    }
}
