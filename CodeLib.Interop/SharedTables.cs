/*
 * Exposes one static Hashtable, Entries, which stays null until something assigns it.
 */
using System.Collections;

internal class SharedTables {
    internal static Hashtable Entries;
}
