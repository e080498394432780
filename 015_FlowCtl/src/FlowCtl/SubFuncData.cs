/*
 * Reads and writes the sub-functions of menu groups in SQL Server through ADO.NET, using one
 * connection supplied by the caller. LoadMenu lists the TGroup rows of type -100 that have a
 * parent and are not themselves a parent. Load turns each t_subFunc row of one group into a
 * SubFunc in FIndex order. Save walks a collection and, per item, inserts, updates or deletes a
 * row according to its id and dbStatus. Images are stored as PNG bytes, colours as ARGB ints, and
 * fonts as separate name, size and style columns.
 */
using System;
using System.Drawing;
using System.Drawing.Imaging;
using System.Text;
using System.IO;

using System.Data.SqlClient;
using System.Data;

namespace FlowCtl
{
    ///<summary>
    ///持久化客户端功功能,实用ADO.NET操作SqlSqlServer数据库;
    ///</summary>
    class SubFuncData
    {
        /// <summary>
        /// The class never opens or closes this connection. SqlDataAdapter.Fill opens and closes a
        /// closed connection by itself, but ExecuteNonQuery in the save path needs the connection
        /// already open.
        /// </summary>
        SqlConnection connection;

        public SubFuncData(SqlConnection connection)
        {
            this.connection = connection;
        }

        public DataSet LoadMenu()
        {
            DataSet ds = new DataSet();
            StringBuilder sqlGrp = new StringBuilder();

            // The NOT IN subquery drops any group that appears as some type -100 row's fparentid.
            // Together with fid>0 and fparentid<>0, this leaves only groups that have a parent and
            // no child groups, ordered by FNo.
            sqlGrp.Append(" select FID,FNo,FName from \n");
            sqlGrp.Append("TGroup where ftype=-100 and fid>0 \n");
            sqlGrp.Append("and fparentid<>0 and \n");
            sqlGrp.Append(" fid not in (select distinct fparentid from tgroup where ftype=-100) \n");
            sqlGrp.Append("order by fno");

            SqlDataAdapter adapter = new SqlDataAdapter(sqlGrp.ToString(), connection);
            adapter.Fill(ds);

            return ds;

        }

        ///<summary>
        /// 装载指定菜单的子功能
        ///</summary>
        ///<param name="groupID">菜单ID</param>
        ///<returns>子功能集合</returns>
        public SubFuncCollection Load(int groupID)
        {
            DataSet ds = loadFromDB(groupID);

            SubFuncCollection subFuncs = new SubFuncCollection();

            // Fill creates the table even when no rows match, so an empty group yields an empty
            // collection.
            foreach (DataRow row in ds.Tables["t_subfunc"].Rows)
            {
                subFuncs.Add(buildSubFunc(row));
            }
            return subFuncs;
        }

        private DataSet loadFromDB(int groupID)
        {
            StringBuilder queryMenu = new StringBuilder();
            DataSet ds = new DataSet();

            queryMenu.Append("select * from t_subFunc where FGroupID = @groupid order by FIndex");
            SqlDataAdapter adapter = new SqlDataAdapter(queryMenu.ToString(), connection);
            // The group id is passed as a parameter rather than concatenated into the SQL text.
            adapter.SelectCommand.Parameters.AddWithValue("@groupid", groupID);

            // The result table is named so that Load can look it up by name.
            adapter.Fill(ds, "t_subFunc");

            return ds;
        }

        private SubFunc buildSubFunc(DataRow subFuncRow)
        {
            SubFunc subFunc = new SubFunc();

            // These casts expect non-NULL columns of matching SQL types. A NULL in any of them
            // throws InvalidCastException and aborts the whole Load.
            subFunc.id = (Guid)subFuncRow["FID"];
            // Freshly loaded items are marked unchanged, so Save issues no SQL for them unless
            // something sets another status.
            subFunc.dbStatus = ENU_DBStatus.NoChanged;
            subFunc.Name = (string)subFuncRow["FName"];
            subFunc.MenuID = (int)subFuncRow["FMenuID"];
            subFunc.index = (int)subFuncRow["FIndex"];

            // FImage may be NULL. A blob that cannot be decoded is only logged to the console and
            // leaves Image unset, so the rest of the row still loads.
            if (!Convert.IsDBNull(subFuncRow["FImage"]))
            {
                try
                {
                    byte[] blobData = (byte[])subFuncRow["FImage"];

                    // The stream is left open because a GDI+ image created from a stream needs
                    // that stream for its whole lifetime.
                    MemoryStream stream = new MemoryStream(blobData);

                    Image image = Image.FromStream(stream);

                    subFunc.Image = image;
                }
                catch (Exception ex)
                {
                    Console.WriteLine(ex.StackTrace);
                }
            }

            subFunc.Parameter = (string)subFuncRow["FParameter"];
            // FTextColor holds the value written by Color.ToArgb, so for example -16777216 comes
            // back as opaque black.
            subFunc.TextColor = Color.FromArgb((int)subFuncRow["FTextColor"]);
            subFunc.Type = (ENU_FuncType)subFuncRow["FType"];

            int left = (int)subFuncRow["FLeft"];
            int top = (int)subFuncRow["FTop"];
            int width = (int)subFuncRow["FWidth"];
            int height = (int)subFuncRow["FHeight"];
            subFunc.Rect = new Rectangle(left, top, width, height);

            string textFontName = (string)subFuncRow["FFontName"];
            // FFontSize arrives as decimal and must be unboxed as decimal before narrowing to
            // float. FFontStyle is the int value of the FontStyle flags, so for example 3 means
            // Bold|Italic.
            float textFontSize = (float)(decimal)subFuncRow["FFontSize"];
            FontStyle textFontStyle = (FontStyle)(int)subFuncRow["FFontStyle"];

            subFunc.TextFont = new Font(textFontName, textFontSize, textFontStyle);

            // FCursor is a position in Util.cursors; the save path writes it via
            // Util.GetCursorIndex.
            subFunc.Cursor = Util.cursors[(int)subFuncRow["FCursor"]];


            return subFunc;
        }

        ///<summary>
        /// 保存子功能到指定菜单的子功能到集合
        ///</summary>
        ///<param name="subFuncs">子功能集合</param>
        ///<param name="groupID">菜单ID</param>
        public void Save(SubFuncCollection subFuncs, int groupID)
        {
            // Items are saved one by one in collection order, each with its own statement.
            foreach (SubFunc subFunc in subFuncs)
            {
                SaveSubFunc(groupID, subFunc);
            }
        }

        private void SaveSubFunc(int parentID, SubFunc subFunc)
        {
            // An empty id marks an item that has never been stored. Unless it is marked Delete, it
            // is inserted regardless of its dbStatus.
            if (subFunc.id == Guid.Empty && subFunc.dbStatus != ENU_DBStatus.Delete)
            {
                // The new Guid is written back onto the object, so a later Save goes through
                // update or delete instead of inserting the item a second time.
                subFunc.id = Guid.NewGuid();
                NewSubFunc(parentID, subFunc);
                return;
            }

            // Stored items with NoChanged, or any status other than Update or Delete, produce no
            // SQL.
            switch (subFunc.dbStatus)
            {
                case ENU_DBStatus.Update:
                    UpdateSubFunc(subFunc);
                    break;
                case ENU_DBStatus.Delete:
                    DeletSubFunc(subFunc.id);
                    break;
            }
        }

        private void NewSubFunc(int parentID, SubFunc subFunc)
        {
            // With no image the stream stays empty, and FImage is written as an empty byte array,
            // not NULL.
            MemoryStream stream = new MemoryStream();
            if (subFunc.Image != null)
            {
                subFunc.Image.Save(stream, ImageFormat.Png);
            }
            StringBuilder savesubFunc = new StringBuilder();

            savesubFunc.Append(" insert into t_subFunc (FID,FName,FImage,FParameter,FTextColor,FType");
            savesubFunc.Append(" ,FLeft,FTop,FWidth,FHeight,FFontName,FFontSize,FFontStyle,FCursor,FGroupID,FIndex,FMenuID)  \n");
            savesubFunc.Append(" values (@id,@name,@image,@parameter,@textcolor,@type,@left,@top,@width,@height,@fontname,@fontsize,@fontstyle,@cursor,@parentid,@index,@menuid)  \n");

            SqlCommand savesubFuncCommand = new SqlCommand(savesubFunc.ToString(), connection);

            // Parameters are bound by name to the placeholders, so the order of these AddWithValue
            // calls does not matter.
            savesubFuncCommand.Parameters.AddWithValue("@id", subFunc.id);
            savesubFuncCommand.Parameters.AddWithValue("@parameter", subFunc.Parameter);
            savesubFuncCommand.Parameters.AddWithValue("@name", subFunc.Name);
            savesubFuncCommand.Parameters.AddWithValue("@image", stream.ToArray());
            savesubFuncCommand.Parameters.AddWithValue("@textcolor", subFunc.TextColor.ToArgb());
            savesubFuncCommand.Parameters.AddWithValue("@type", (int)subFunc.Type);
            savesubFuncCommand.Parameters.AddWithValue("@left", subFunc.Rect.Left);
            savesubFuncCommand.Parameters.AddWithValue("@top", subFunc.Rect.Top);
            savesubFuncCommand.Parameters.AddWithValue("@width", subFunc.Rect.Width);
            savesubFuncCommand.Parameters.AddWithValue("@height", subFunc.Rect.Height);
            savesubFuncCommand.Parameters.AddWithValue("@fontname", subFunc.TextFont.Name);
            savesubFuncCommand.Parameters.AddWithValue("@fontsize", subFunc.TextFont.Size);
            savesubFuncCommand.Parameters.AddWithValue("@fontstyle", (int)subFunc.TextFont.Style);
            // The cursor is stored as the number returned by Util.GetCursorIndex, which Load uses
            // as a position in Util.cursors.
            savesubFuncCommand.Parameters.AddWithValue("@cursor", Util.GetCursorIndex(subFunc.Cursor));
            // parentID goes into FGroupID, the column that loadFromDB filters on.
            savesubFuncCommand.Parameters.AddWithValue("@parentid", parentID);
            savesubFuncCommand.Parameters.AddWithValue("@index", subFunc.index);
            savesubFuncCommand.Parameters.AddWithValue("@menuid", subFunc.MenuID);
            savesubFuncCommand.ExecuteNonQuery();
        }

        private void DeletSubFunc(Guid guid)
        {
            StringBuilder delsubFunc = new StringBuilder();

            // The row is deleted by FID alone, without checking which group it belongs to.
            delsubFunc.Append(" delete from t_subfunc where fid = @id");

            SqlCommand delsubFuncCommand = new SqlCommand(delsubFunc.ToString(), connection);

            delsubFuncCommand.Parameters.AddWithValue("@id", guid);

            delsubFuncCommand.ExecuteNonQuery();
        }

        private void UpdateSubFunc(SubFunc subFunc)
        {
            MemoryStream stream = new MemoryStream();
            if (subFunc.Image != null)
            {
                subFunc.Image.Save(stream, ImageFormat.Png);
            }
            StringBuilder updsubFunc = new StringBuilder();

            // Every column except FID and FGroupID is rewritten, so an update never moves an item
            // to another group.
            updsubFunc.Append(" update t_subFunc  set FName = @name,FImage = @image,FParameter = @parameter,FTextColor = @textcolor,FType = @type");
            updsubFunc.Append(" ,FLeft = @left,FTop = @top,FWidth = @width,FHeight = @height,FFontName = @fontname,FFontSize = @fontsize,FFontStyle = @fontstyle,FCursor = @cursor   \n");
            updsubFunc.Append(" ,FIndex = @index,FMenuID=@menuid   \n");
            updsubFunc.Append(" where fid = @id ");

            SqlCommand updsubFuncCommand = new SqlCommand(updsubFunc.ToString(), connection);

            updsubFuncCommand.Parameters.AddWithValue("@id", subFunc.id);
            updsubFuncCommand.Parameters.AddWithValue("@name", subFunc.Name);
            updsubFuncCommand.Parameters.AddWithValue("@parameter", subFunc.Parameter);
            updsubFuncCommand.Parameters.AddWithValue("@image", stream.ToArray());
            updsubFuncCommand.Parameters.AddWithValue("@textcolor", subFunc.TextColor.ToArgb());
            updsubFuncCommand.Parameters.AddWithValue("@type", (int)subFunc.Type);
            updsubFuncCommand.Parameters.AddWithValue("@left", subFunc.Rect.Left);
            updsubFuncCommand.Parameters.AddWithValue("@top", subFunc.Rect.Top);
            updsubFuncCommand.Parameters.AddWithValue("@width", subFunc.Rect.Width);
            updsubFuncCommand.Parameters.AddWithValue("@height", subFunc.Rect.Height);
            updsubFuncCommand.Parameters.AddWithValue("@fontname", subFunc.TextFont.Name);
            updsubFuncCommand.Parameters.AddWithValue("@fontsize", subFunc.TextFont.Size);
            updsubFuncCommand.Parameters.AddWithValue("@fontstyle", (int)subFunc.TextFont.Style);
            updsubFuncCommand.Parameters.AddWithValue("@cursor", Util.GetCursorIndex(subFunc.Cursor));
            updsubFuncCommand.Parameters.AddWithValue("@index", subFunc.index);
            updsubFuncCommand.Parameters.AddWithValue("@menuid", subFunc.MenuID);
            updsubFuncCommand.ExecuteNonQuery();
        }
    }
}
