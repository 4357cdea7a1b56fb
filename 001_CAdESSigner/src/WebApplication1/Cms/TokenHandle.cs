/*
 * Loads a PKCS#11 library from the given path and returns a JsonSigner for the first token slot
 * where a read-only session opens and a user login with the PIN succeeds. The signer takes over
 * that slot and its logged-in session, and the library stays loaded behind them. A failure on one
 * slot is printed and that slot's session is disposed before the next slot is tried. Null comes
 * back when no slot works or the library cannot be loaded.
 */
using CAdESSigner;
using Net.Pkcs11Interop.Common;
using Net.Pkcs11Interop.HighLevelAPI;
using System;
using System.Collections.Generic;

namespace WebApplication1.Cms
{
    public class TokenHandle
    {
        public static CAdESSigner.JsonSigner LoadToken(string libraryPath, string pin)
        {
            if (String.IsNullOrEmpty(libraryPath))
                throw new ArgumentNullException("libraryPath");

            if (pin == null)
                throw new ArgumentNullException("pin");
        
            IPkcs11Library pkcs11 = null;
            try
            {
                Pkcs11InteropFactories factories = new Pkcs11InteropFactories();
                pkcs11 = factories.Pkcs11LibraryFactory.LoadPkcs11Library(factories, libraryPath, AppType.MultiThreaded);
                List<ISlot> slots = pkcs11.GetSlotList(SlotsType.WithTokenPresent);
                foreach (ISlot slotItem in slots)
                {
                    ISlotInfo slotInfo = slotItem.GetSlotInfo();
                    if (slotInfo.SlotFlags.TokenPresent)
                    {
                        ISession session = null;
                        try
                        {
                           
                            session = slotItem.OpenSession(SessionType.ReadOnly);
                            // An empty PIN passes the null check above, but here each slot's
                            // session is closed and the slot skipped, so LoadToken returns null.
                            if (String.IsNullOrEmpty(pin))
                            {
                                if (session != null)
                                {
                                    session.Dispose();
                                    session = null;
                                }
                                continue;
                            }
                            // A wrong PIN throws here; the catch below disposes the session and
                            // the loop moves on to the next slot.
                            session.Login(CKU.CKU_USER, pin);
                            JsonSigner signer = new JsonSigner(slotItem, session);
                            return signer;
                        }
                        catch (Exception ex)
                        {
                            Console.WriteLine(ex);
                            if (session != null)
                            {
                                session.Dispose();
                                session = null;
                            }
                        }
                    }
                }
                // No slot gave a logged-in session, so nothing holds on to the library
                pkcs11.Dispose();
            }
            catch (Exception ex)
            {
                Console.WriteLine(ex);
                // Reached when loading the library or listing its slots fails; the library, if it
                // was loaded, is released and null is returned.
                if (pkcs11 != null)
                {
                    pkcs11.Dispose();
                    pkcs11 = null;
                }
              
            }
            return null;
        }
    }
}
