/*
 * Loads one MDE document and builds its object tree from three tables whose common name prefix
 * TableMode picks. The document row comes first, then every position and every reference with the
 * same key, all read in the given transaction. References are grouped under their position by
 * MdeBelPosID, and each position is hung either under its main position or directly on the
 * document.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using Dapper;

namespace belnetor.Shared.Data
{
    public static class MdeBelegeData
    {
        /// <summary>
        /// Key columns Mandant, MachineID, SessionID and MdeBelID; the string is appended right
        /// after each table name, so its leading space is needed.
        /// </summary>
        private const string Key = " WHERE Mandant = @manId AND MachineID = @machineId AND SessionID = @sessionId AND MdeBelID = @mdeBelId";

        /// <summary>
        /// The document with its positions (sub-positions under their main position) and their
        /// references, each child pointing at its Parent. Throws when the document does not exist.
        /// </summary>
        public static MdeBeleg Get(IDbConnection db, IDbTransaction transaction, short manId, int sessionId, string machineId, long mdeBelId, TableMode mode)
        {
            var table = tableName(mode);
            var key = new { manId, machineId, sessionId, mdeBelId };
            var beleg = db.QueryFirstOrDefault<MdeBeleg>("SELECT * FROM " + table + Key, key, transaction);
            if (beleg == null)
                throw new KeyNotFoundException(string.Format("MDE document {0}/{1}/{2} (Mandant {3}) not found.", machineId, sessionId, mdeBelId, manId));

            var positionen = db.Query<MdeBelegPosition>("SELECT * FROM " + table + "Positionen" + Key + " ORDER BY PosIndex, MdeBelPosID", key, transaction).ToList();
            var referenzen = db.Query<MdeBelegPositionReferenz>("SELECT * FROM " + table + "PositionenReferenz" + Key + " ORDER BY MdeBelPosID, ReferenzBelPosID", key, transaction).ToList();
            // Throws ArgumentException if two positions share an MdeBelPosID.
            var byId = positionen.ToDictionary(p => p.MdeBelPosID);
            foreach (var position in positionen)
            {
                position.Parent = beleg;
                position.Referenzen = referenzen.Where(r => r.MdeBelPosID == position.MdeBelPosID).ToList();
                foreach (var referenz in position.Referenzen) referenz.Parent = position;
                MdeBelegPosition main;
                // Example: position 7 with MdeBelPosStID 5 goes under position 5 if 5 was loaded;
                // an StID of 7 (itself), 99 (not loaded) or null makes it top-level.
                if (position.MdeBelPosStID.HasValue && position.MdeBelPosStID != position.MdeBelPosID && byId.TryGetValue(position.MdeBelPosStID.Value, out main))
                    main.Unterpositionen.Add(position);
                else
                    beleg.Positionen.Add(position);
            }
            return beleg;
        }

        private static string tableName(TableMode mode)
        {
            switch (mode)
            {
                case TableMode.Produktiv: return "abaMdeBelege";
                default: throw new ArgumentOutOfRangeException("mode");
            }
        }
    }
}
