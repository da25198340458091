/*
 * Two tables, Lic_Produit for the products and lic_licence for the licence files, are linked by
 * the relation Lic_Produit_lic_licence on Cle_Produit. Product rows are unique on Cle_Produit and
 * are looked up with FindByCle_Produit, while licence rows are unique on the pair IL and NC. Each
 * table builds its columns in its own InitClass, and its NewRowFromBuilder override makes NewRow
 * return the typed row, whose properties read and write through those columns. Callers make rows
 * with Newlic_licenceRow or NewLic_ProduitRow, fill them and then add them; the enforced keys are
 * checked at that add.
 */
using System;
using System.Data;

namespace CalreVo.Kernel
{
    /// <summary>
    /// Typed DataSet of the named licences, held in memory only: the products of
    /// server-products.xml (Lic_Produit) and one row per named-licence file (lic_licence), joined on
    /// Cle_Produit. Written by hand in the shape of the designer's typed DataSets, with only the
    /// columns its callers use.
    /// </summary>
    [System.ComponentModel.DesignerCategory("code")]
    public class dsLicencesNommees : DataSet
    {
        /// <summary>
        /// The three fields are assigned in InitClass, and the tables are returned by the
        /// lic_licence and Lic_Produit properties.
        /// </summary>
        private lic_licenceDataTable tablelic_licence;
        private Lic_ProduitDataTable tableLic_Produit;
        /// <summary>
        /// A product row reaches its licence rows through this relation with GetChildRows. A
        /// licence row reaches its product with GetParentRow, which gives null when no product has
        /// that Cle_Produit.
        /// </summary>
        private DataRelation relationLic_Produit_lic_licence;

        public dsLicencesNommees()
        {
            this.BeginInit();
            this.InitClass();
            this.EndInit();
        }

        public lic_licenceDataTable lic_licence
        {
            get { return this.tablelic_licence; }
        }

        public Lic_ProduitDataTable Lic_Produit
        {
            get { return this.tableLic_Produit; }
        }

        private void InitClass()
        {
            this.DataSetName = "dsLicencesNommees";
            // With constraints enforced, the two unique keys below reject duplicate rows at
            // Rows.Add.
            this.EnforceConstraints = true;
            this.tablelic_licence = new lic_licenceDataTable();
            base.Tables.Add(this.tablelic_licence);
            this.tableLic_Produit = new Lic_ProduitDataTable();
            // Both tables must be in the set before the relation is built, because a DataRelation
            // joins columns of tables in the same DataSet.
            base.Tables.Add(this.tableLic_Produit);
            // No foreign key: a licence file of a product missing from the products file is still
            // listed, with its error.
            this.relationLic_Produit_lic_licence = new DataRelation("Lic_Produit_lic_licence", new DataColumn[] { this.tableLic_Produit.Cle_ProduitColumn }, new DataColumn[] { this.tablelic_licence.Cle_ProduitColumn }, false);
            // Adding the relation to Relations is what lets GetChildRows and GetParentRow move
            // between the two tables.
            this.Relations.Add(this.relationLic_Produit_lic_licence);
        }

        /// <summary>
        /// Columns hold only what callers set. Nothing here derives Description_1ere_ligne,
        /// Nb_Users_Perm or str_Users_Perm from the other columns.
        /// </summary>
        public class lic_licenceDataTable : TypedTableBase<lic_licenceRow>
        {
            private DataColumn columnPath;
            private DataColumn columnIL;
            private DataColumn columnVL;
            private DataColumn columnCle_Produit;
            private DataColumn columnNC;
            private DataColumn columnCRCE;
            private DataColumn columnDescription;
            private DataColumn columnDescription_1ere_ligne;
            private DataColumn columnNb_Users_Perm;
            private DataColumn columnNb_Users_Temp;
            private DataColumn columnstr_Users_Perm;
            private DataColumn columnstr_Users_Temp;
            private DataColumn columnDL_Date;

            public lic_licenceDataTable()
            {
                // Same table name as in dsLicences. Each DataSet is separate, so the two tables do
                // not clash.
                this.TableName = "lic_licence";
                this.BeginInit();
                this.InitClass();
                this.EndInit();
            }

            public DataColumn PathColumn { get { return this.columnPath; } }
            public DataColumn ILColumn { get { return this.columnIL; } }
            public DataColumn VLColumn { get { return this.columnVL; } }
            public DataColumn Cle_ProduitColumn { get { return this.columnCle_Produit; } }
            public DataColumn NCColumn { get { return this.columnNC; } }
            public DataColumn CRCEColumn { get { return this.columnCRCE; } }
            public DataColumn DescriptionColumn { get { return this.columnDescription; } }
            public DataColumn Description_1ere_ligneColumn { get { return this.columnDescription_1ere_ligne; } }
            public DataColumn Nb_Users_PermColumn { get { return this.columnNb_Users_Perm; } }
            public DataColumn Nb_Users_TempColumn { get { return this.columnNb_Users_Temp; } }
            public DataColumn str_Users_PermColumn { get { return this.columnstr_Users_Perm; } }
            public DataColumn str_Users_TempColumn { get { return this.columnstr_Users_Temp; } }
            public DataColumn DL_DateColumn { get { return this.columnDL_Date; } }

            /// <summary>
            /// Rows.Add checks the IL, NC key. A second row with the same pair raises
            /// ConstraintException, and a row that lacks IL or NC raises NoNullAllowedException.
            /// </summary>
            public void Addlic_licenceRow(lic_licenceRow row)
            {
                this.Rows.Add(row);
            }

            /// <summary>
            /// The new row is detached, and all of its columns hold DBNull until they are set.
            /// </summary>
            public lic_licenceRow Newlic_licenceRow()
            {
                return (lic_licenceRow)this.NewRow();
            }

            /// <summary>
            /// Makes every row of this table a lic_licenceRow, so the cast in Newlic_licenceRow
            /// holds.
            /// </summary>
            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                return new lic_licenceRow(builder);
            }

            protected override Type GetRowType()
            {
                return typeof(lic_licenceRow);
            }

            /// <summary>
            /// Every column is typed: DL_Date stores DateTime and the counts store int. Values set
            /// through the row are converted to these types.
            /// </summary>
            private void InitClass()
            {
                this.columnPath = new DataColumn("Path", typeof(string));
                this.columnIL = new DataColumn("IL", typeof(byte));
                this.columnVL = new DataColumn("VL", typeof(byte));
                this.columnCle_Produit = new DataColumn("Cle_Produit", typeof(string));
                this.columnNC = new DataColumn("NC", typeof(byte));
                this.columnCRCE = new DataColumn("CRCE", typeof(string));
                this.columnDescription = new DataColumn("Description", typeof(string));
                this.columnDescription_1ere_ligne = new DataColumn("Description_1ere_ligne", typeof(string));
                this.columnNb_Users_Perm = new DataColumn("Nb_Users_Perm", typeof(int));
                this.columnNb_Users_Temp = new DataColumn("Nb_Users_Temp", typeof(int));
                this.columnstr_Users_Perm = new DataColumn("str_Users_Perm", typeof(string));
                this.columnstr_Users_Temp = new DataColumn("str_Users_Temp", typeof(string));
                this.columnDL_Date = new DataColumn("DL_Date", typeof(DateTime));
                // The order of this array gives the column ordinals.
                foreach (DataColumn colonne in new DataColumn[] { columnPath, columnIL, columnVL, columnCle_Produit, columnNC, columnCRCE, columnDescription, columnDescription_1ere_ligne, columnNb_Users_Perm, columnNb_Users_Temp, columnstr_Users_Perm, columnstr_Users_Temp, columnDL_Date })
                {
                    this.Columns.Add(colonne);
                }
                // Primary key on the pair IL, NC: two rows clash only when both values match.
                // Example: rows with IL 3, NC 1 and IL 3, NC 2 are both accepted, but a second row
                // with IL 3, NC 1 is rejected. As key columns, IL and NC cannot be null.
                this.Constraints.Add(new UniqueConstraint("Constraint1", new DataColumn[] { this.columnIL, this.columnNC }, true));
            }
        }

        /// <summary>
        /// Getters cast the stored object to the column's type, so reading a column left at DBNull
        /// throws InvalidCastException. DL_Date and the counts need a value before they are read.
        /// </summary>
        public class lic_licenceRow : DataRow
        {
            private lic_licenceDataTable tablelic_licence;

            internal lic_licenceRow(DataRowBuilder rb) : base(rb)
            {
                // The typed table is captured once, so each accessor reaches its column by
                // reference.
                this.tablelic_licence = (lic_licenceDataTable)this.Table;
            }

            /// <summary>
            /// Path is not part of the key, so two rows may share a path as long as their IL and NC
            /// pairs differ.
            /// </summary>
            public string Path
            {
                get { return (string)this[this.tablelic_licence.PathColumn]; }
                set { this[this.tablelic_licence.PathColumn] = value; }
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

            /// <summary>
            /// Links the row to its product through the relation. Any string is accepted, even one
            /// that no Lic_Produit row has.
            /// </summary>
            public string Cle_Produit
            {
                get { return (string)this[this.tablelic_licence.Cle_ProduitColumn]; }
                set { this[this.tablelic_licence.Cle_ProduitColumn] = value; }
            }

            /// <summary>
            /// As a byte, NC runs from 0 to 255, which bounds the number of distinct rows per IL
            /// under the key.
            /// </summary>
            public byte NC
            {
                get { return (byte)this[this.tablelic_licence.NCColumn]; }
                set { this[this.tablelic_licence.NCColumn] = value; }
            }

            public string CRCE
            {
                get { return (string)this[this.tablelic_licence.CRCEColumn]; }
                set { this[this.tablelic_licence.CRCEColumn] = value; }
            }

            public string Description
            {
                get { return (string)this[this.tablelic_licence.DescriptionColumn]; }
                set { this[this.tablelic_licence.DescriptionColumn] = value; }
            }

            public string Description_1ere_ligne
            {
                get { return (string)this[this.tablelic_licence.Description_1ere_ligneColumn]; }
                set { this[this.tablelic_licence.Description_1ere_ligneColumn] = value; }
            }

            public int Nb_Users_Perm
            {
                get { return (int)this[this.tablelic_licence.Nb_Users_PermColumn]; }
                set { this[this.tablelic_licence.Nb_Users_PermColumn] = value; }
            }

            public int Nb_Users_Temp
            {
                get { return (int)this[this.tablelic_licence.Nb_Users_TempColumn]; }
                set { this[this.tablelic_licence.Nb_Users_TempColumn] = value; }
            }

            public string str_Users_Perm
            {
                get { return (string)this[this.tablelic_licence.str_Users_PermColumn]; }
                set { this[this.tablelic_licence.str_Users_PermColumn] = value; }
            }

            public string str_Users_Temp
            {
                get { return (string)this[this.tablelic_licence.str_Users_TempColumn]; }
                set { this[this.tablelic_licence.str_Users_TempColumn] = value; }
            }

            /// <summary>
            /// Unboxes to DateTime. An unset date throws instead of giving DateTime.MinValue.
            /// </summary>
            public DateTime DL_Date
            {
                get { return (DateTime)this[this.tablelic_licence.DL_DateColumn]; }
                set { this[this.tablelic_licence.DL_DateColumn] = value; }
            }
        }

        /// <summary>
        /// One row per product. Cle_Produit is the primary key, and FindByCle_Produit relies on it.
        /// </summary>
        public class Lic_ProduitDataTable : TypedTableBase<Lic_ProduitRow>
        {
            private DataColumn columnCle_Produit;
            private DataColumn columnNom_Produit;
            private DataColumn columnNom_Version;
            private DataColumn columnIL;
            private DataColumn columnVL;
            private DataColumn columnCLV;
            private DataColumn columnNb_Parties;
            private DataColumn columnAvecCRCE;
            private DataColumn columnDL2023;

            public Lic_ProduitDataTable()
            {
                this.TableName = "Lic_Produit";
                this.BeginInit();
                this.InitClass();
                this.EndInit();
            }

            public DataColumn Cle_ProduitColumn { get { return this.columnCle_Produit; } }
            public DataColumn Nom_ProduitColumn { get { return this.columnNom_Produit; } }
            public DataColumn Nom_VersionColumn { get { return this.columnNom_Version; } }
            public DataColumn ILColumn { get { return this.columnIL; } }
            public DataColumn VLColumn { get { return this.columnVL; } }
            public DataColumn CLVColumn { get { return this.columnCLV; } }
            public DataColumn Nb_PartiesColumn { get { return this.columnNb_Parties; } }
            public DataColumn AvecCRCEColumn { get { return this.columnAvecCRCE; } }
            public DataColumn DL2023Column { get { return this.columnDL2023; } }

            /// <summary>
            /// A second product with the same Cle_Produit raises ConstraintException here.
            /// </summary>
            public void AddLic_ProduitRow(Lic_ProduitRow row)
            {
                this.Rows.Add(row);
            }

            public Lic_ProduitRow NewLic_ProduitRow()
            {
                return (Lic_ProduitRow)this.NewRow();
            }

            /// <summary>
            /// Rows.Find searches by the primary key set in InitClass. Looking up a Cle_Produit
            /// that was never loaded returns null rather than throwing.
            /// </summary>
            public Lic_ProduitRow FindByCle_Produit(string Cle_Produit)
            {
                return (Lic_ProduitRow)this.Rows.Find(new object[] { Cle_Produit });
            }

            /// <summary>
            /// Makes NewRow build a Lic_ProduitRow, so the cast in NewLic_ProduitRow holds.
            /// </summary>
            protected override DataRow NewRowFromBuilder(DataRowBuilder builder)
            {
                return new Lic_ProduitRow(builder);
            }

            protected override Type GetRowType()
            {
                return typeof(Lic_ProduitRow);
            }

            /// <summary>
            /// The bool columns AvecCRCE and DL2023 have no default, so they must be set before
            /// their getters are used.
            /// </summary>
            private void InitClass()
            {
                this.columnCle_Produit = new DataColumn("Cle_Produit", typeof(string));
                this.columnNom_Produit = new DataColumn("Nom_Produit", typeof(string));
                this.columnNom_Version = new DataColumn("Nom_Version", typeof(string));
                this.columnIL = new DataColumn("IL", typeof(byte));
                this.columnVL = new DataColumn("VL", typeof(byte));
                this.columnCLV = new DataColumn("CLV", typeof(string));
                this.columnNb_Parties = new DataColumn("Nb_Parties", typeof(int));
                this.columnAvecCRCE = new DataColumn("AvecCRCE", typeof(bool));
                this.columnDL2023 = new DataColumn("DL2023", typeof(bool));
                foreach (DataColumn colonne in new DataColumn[] { columnCle_Produit, columnNom_Produit, columnNom_Version, columnIL, columnVL, columnCLV, columnNb_Parties, columnAvecCRCE, columnDL2023 })
                {
                    this.Columns.Add(colonne);
                }
                // The true argument makes Cle_Produit the primary key, so it cannot be null and
                // FindByCle_Produit can search on it.
                this.Constraints.Add(new UniqueConstraint("Constraint1", new DataColumn[] { this.columnCle_Produit }, true));
            }
        }

        /// <summary>
        /// Typed access to a product row. Its licence rows are reached through GetChildRows on the
        /// relation, which is not wrapped here.
        /// </summary>
        public class Lic_ProduitRow : DataRow
        {
            private Lic_ProduitDataTable tableLic_Produit;

            internal Lic_ProduitRow(DataRowBuilder rb) : base(rb)
            {
                this.tableLic_Produit = (Lic_ProduitDataTable)this.Table;
            }

            public string Cle_Produit
            {
                get { return (string)this[this.tableLic_Produit.Cle_ProduitColumn]; }
                set { this[this.tableLic_Produit.Cle_ProduitColumn] = value; }
            }

            public string Nom_Produit
            {
                get { return (string)this[this.tableLic_Produit.Nom_ProduitColumn]; }
                set { this[this.tableLic_Produit.Nom_ProduitColumn] = value; }
            }

            public string Nom_Version
            {
                get { return (string)this[this.tableLic_Produit.Nom_VersionColumn]; }
                set { this[this.tableLic_Produit.Nom_VersionColumn] = value; }
            }

            /// <summary>
            /// IL and VL are byte columns here as in lic_licence, so the values can be compared
            /// directly across the two tables.
            /// </summary>
            public byte IL
            {
                get { return (byte)this[this.tableLic_Produit.ILColumn]; }
                set { this[this.tableLic_Produit.ILColumn] = value; }
            }

            public byte VL
            {
                get { return (byte)this[this.tableLic_Produit.VLColumn]; }
                set { this[this.tableLic_Produit.VLColumn] = value; }
            }

            public string CLV
            {
                get { return (string)this[this.tableLic_Produit.CLVColumn]; }
                set { this[this.tableLic_Produit.CLVColumn] = value; }
            }

            /// <summary>
            /// Unboxed as int, so an unset Nb_Parties throws on read.
            /// </summary>
            public int Nb_Parties
            {
                get { return (int)this[this.tableLic_Produit.Nb_PartiesColumn]; }
                set { this[this.tableLic_Produit.Nb_PartiesColumn] = value; }
            }

            public bool AvecCRCE
            {
                get { return (bool)this[this.tableLic_Produit.AvecCRCEColumn]; }
                set { this[this.tableLic_Produit.AvecCRCEColumn] = value; }
            }

            public bool DL2023
            {
                get { return (bool)this[this.tableLic_Produit.DL2023Column]; }
                set { this[this.tableLic_Produit.DL2023Column] = value; }
            }
        }
    }
}
