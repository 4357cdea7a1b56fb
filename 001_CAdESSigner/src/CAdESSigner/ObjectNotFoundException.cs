/*
 * Exception JsonSigner throws when the token holds no matching certificate or private key, or more
 * than one matching key; the constructors only forward to Exception.
 */
using System;

namespace CAdESSigner
{
    public class ObjectNotFoundException : Exception
    {
        public ObjectNotFoundException()
            : base()
        {
        }

        public ObjectNotFoundException(string message)
            :base(message)
        {
        }

        public ObjectNotFoundException(string message, Exception innerException)
            :base(message, innerException)
        {
        }
    }
}
