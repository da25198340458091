/*
 * One table, lic_licence, keyed by Cle_Licence. Callers make a row with Newlic_licenceRow, set it
 * column by column and then add it with Addlic_licenceRow. The table builds its columns in
 * InitClass when it is constructed, and its NewRowFromBuilder override makes every row a
 * lic_licenceRow, so the typed properties read and write through the column objects that the table
 * holds. Constraints are enforced, so a missing or repeated Cle_Licence fails when the row is
 * added.
 */
using System;
using System.Data;

namespace CalreVo.Kernel
{
    /// <summary>
    /// Typed DataSet of the workstation licences, one row per licence (IL/VL/CRCE), held in memory
    /// only. Written by hand in the shape of the designer's typed DataSets, with only the columns
    /// its callers read and write.
    /// </summary>
    [System.ComponentModel.DesignerCategory("code")]
    public class dsLicences : DataSet
    {
        /// <summary>
        /// Created in InitClass and exposed by lic_licence. It is the only table added to this set.
        /// </summary>
        private lic_licenceDataTable tablelic_licence;

        public dsLicences()
        {
            // InitClass runs between BeginInit and EndInit, so the table is added while the
            // DataSet is in its initialisation state.
            this.BeginInit();
            this.InitClass();
            this.EndInit();
        }

        public lic_licenceDataTable lic_licence
        {
            get { return this.tablelic_licence; }
        }

        private void InitClass()
        {
            this.DataSetName = "dsLicences";
            // Because this is true, adding a row that breaks Constraint1 throws instead of keeping
            // the row.
            this.EnforceConstraints = true;
            this.tablelic_licence = new lic_licenceDataTable();
            base.Tables.Add(this.tablelic_licence);
        }

        /// <summary>
        /// The columns are kept as fields, so each row property reaches its value through a column
        /// reference rather than a lookup by name.
        /// </summary>
        public class lic_licenceDataTable : TypedTableBase<lic_licenceRow>
        {
            private DataColumn columnCle_Licence;
            private DataColumn columnCle_Produit;
            private DataColumn columnIL;
            private DataColumn columnVL;
            private DataColumn columnCRCE;
            private DataColumn columnNom_Produit;
            private DataColumn columnNom_Version;
            private DataColumn columnNU;
            private DataColumn columnOpen;
            private DataColumn columnValide;
            private DataColumn columnTexte_Statut;
            private DataColumn columnDescription;
            private DataColumn columnChaine_Options;

            public lic_licenceDataTable()
            {
                // Same name as the lic_licence table of dsLicencesNommees. The two DataSets are
                // separate, so the names do not clash.
                this.TableName = "lic_licence";
                this.BeginInit();
                this.InitClass();
                this.EndInit();
            }

            public DataColumn Cle_LicenceColumn { get { return this.columnCle_Licence; } }
            public DataColumn Cle_ProduitColumn { get { return this.columnCle_Produit; } }
            public DataColumn ILColumn { get { return this.columnIL; } }
            public DataColumn VLColumn { get { return this.columnVL; } }
            public DataColumn CRCEColumn { get { return this.columnCRCE; } }
            public DataColumn Nom_ProduitColumn { get { return this.columnNom_Produit; } }
            public DataColumn Nom_VersionColumn { get { return this.columnNom_Version; } }
            public DataColumn NUColumn { get { return this.columnNU; } }
            public DataColumn OpenColumn { get { return this.columnOpen; } }
            public DataColumn ValideColumn { get { return this.columnValide; } }
            public DataColumn Texte_StatutColumn { get { return this.columnTexte_Statut; } }
            public DataColumn DescriptionColumn { get { return this.columnDescription; } }
            public DataColumn Chaine_OptionsColumn { get { return this.columnChaine_Options; } }

            /// <summary>
            /// Rows.Add checks Constraint1 here. A duplicate Cle_Licence raises
            /// ConstraintException, a null one raises NoNullAllowedException, and in either case
            /// the row is not added.
            /// </summary>
            public void Addlic_licenceRow(lic_licenceRow row)
            {
                this.Rows.Add(row);
            }

            /// <summary>
            /// Returns a detached row in which every column holds DBNull, because no column has a
            /// default. Any column that will be read must be set first.
            /// </summary>
            public lic_licenceRow Newlic_licenceRow()
            {
                return (lic_licenceRow)this.NewRow();
            }

            /// <summary>
            /// Called by NewRow. Without this override the rows would be plain DataRow objects and
            /// the cast in Newlic_licenceRow would fail.
            /// </summary>
            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                return new lic_licenceRow(builder);
            }

            /// <summary>
            /// Works with NewRowFromBuilder to tell the base table which row type it builds.
            /// </summary>
            protected override Type GetRowType()
            {
                return typeof(lic_licenceRow);
            }

            /// <summary>
            /// Each column is typed, so a value given through the row indexer is converted to that
            /// type, or an exception is thrown when it cannot be converted.
            /// </summary>
            private void InitClass()
            {
                this.columnCle_Licence = new DataColumn("Cle_Licence", typeof(string));
                this.columnCle_Produit = new DataColumn("Cle_Produit", typeof(string));
                this.columnIL = new DataColumn("IL", typeof(byte));
                this.columnVL = new DataColumn("VL", typeof(byte));
                this.columnCRCE = new DataColumn("CRCE", typeof(string));
                this.columnNom_Produit = new DataColumn("Nom_Produit", typeof(string));
                this.columnNom_Version = new DataColumn("Nom_Version", typeof(string));
                this.columnNU = new DataColumn("NU", typeof(int));
                this.columnOpen = new DataColumn("Open", typeof(bool));
                this.columnValide = new DataColumn("Valide", typeof(bool));
                this.columnTexte_Statut = new DataColumn("Texte_Statut", typeof(string));
                this.columnDescription = new DataColumn("Description", typeof(string));
                this.columnChaine_Options = new DataColumn("Chaine_Options", typeof(string));
                // The order of this array sets the ordinal position of each column in the table.
                foreach (DataColumn colonne in new DataColumn[] { columnCle_Licence, columnCle_Produit, columnIL, columnVL, columnCRCE, columnNom_Produit, columnNom_Version, columnNU, columnOpen, columnValide, columnTexte_Statut, columnDescription, columnChaine_Options })
                {
                    this.Columns.Add(colonne);
                }
                // The last argument makes Cle_Licence the primary key, so Rows.Find can look rows
                // up by it.
                this.Constraints.Add(new UniqueConstraint("Constraint1", new DataColumn[] { this.columnCle_Licence }, true));
                // Together with the key, this means a row without a licence key cannot be added.
                this.columnCle_Licence.AllowDBNull = false;
                this.columnCle_Licence.Unique = true;
            }
        }

        /// <summary>
        /// Each property casts or unboxes the stored object to the column's exact type. A column
        /// that still holds DBNull makes the getter throw InvalidCastException, so a getter only
        /// works for a value that was set.
        /// </summary>
        public class lic_licenceRow : DataRow
        {
            private lic_licenceDataTable tablelic_licence;

            internal lic_licenceRow(DataRowBuilder rb) : base(rb)
            {
                // The typed table is captured once, so every accessor finds its column through it.
                this.tablelic_licence = (lic_licenceDataTable)this.Table;
            }

            public string Cle_Licence
            {
                get { return (string)this[this.tablelic_licence.Cle_LicenceColumn]; }
                set { this[this.tablelic_licence.Cle_LicenceColumn] = value; }
            }

            public string Cle_Produit
            {
                get { return (string)this[this.tablelic_licence.Cle_ProduitColumn]; }
                set { this[this.tablelic_licence.Cle_ProduitColumn] = value; }
            }

            public byte IL
            {
                get { return (byte)this[this.tablelic_licence.ILColumn]; }
                set { this[this.tablelic_licence.ILColumn] = value; }
            }

            public byte VL
            {
                get { return (byte)this[this.tablelic_licence.VLColumn]; }
                set { this[this.tablelic_licence.VLColumn] = value; }
            }

            public string CRCE
            {
                get { return (string)this[this.tablelic_licence.CRCEColumn]; }
                set { this[this.tablelic_licence.CRCEColumn] = value; }
            }

            public string Nom_Produit
            {
                get { return (string)this[this.tablelic_licence.Nom_ProduitColumn]; }
                set { this[this.tablelic_licence.Nom_ProduitColumn] = value; }
            }

            public string Nom_Version
            {
                get { return (string)this[this.tablelic_licence.Nom_VersionColumn]; }
                set { this[this.tablelic_licence.Nom_VersionColumn] = value; }
            }

            /// <summary>
            /// Unboxing needs the exact type, and NU stores int, so this cast holds for any value
            /// the setter wrote.
            /// </summary>
            public int NU
            {
                get { return (int)this[this.tablelic_licence.NUColumn]; }
                set { this[this.tablelic_licence.NUColumn] = value; }
            }

            public bool Open
            {
                get { return (bool)this[this.tablelic_licence.OpenColumn]; }
                set { this[this.tablelic_licence.OpenColumn] = value; }
            }

            public bool Valide
            {
                get { return (bool)this[this.tablelic_licence.ValideColumn]; }
                set { this[this.tablelic_licence.ValideColumn] = value; }
            }

            public string Texte_Statut
            {
                get { return (string)this[this.tablelic_licence.Texte_StatutColumn]; }
                set { this[this.tablelic_licence.Texte_StatutColumn] = value; }
            }

            public string Description
            {
                get { return (string)this[this.tablelic_licence.DescriptionColumn]; }
                set { this[this.tablelic_licence.DescriptionColumn] = value; }
            }

            /// <summary>
            /// Like the other string columns, an unset Chaine_Options throws on read instead of
            /// returning an empty string.
            /// </summary>
            public string Chaine_Options
            {
                get { return (string)this[this.tablelic_licence.Chaine_OptionsColumn]; }
                set { this[this.tablelic_licence.Chaine_OptionsColumn] = value; }
            }
        }
    }
}
