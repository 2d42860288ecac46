/*
 * Stores and restores named chart layouts: the per-channel display settings of managed MAIN-side
 * series are captured into a DataSet with a "Channel" table and a one-row "Version" table, written
 * as XML layout files, and listed by path in a catalog file. The snapshots list runs parallel to
 * LayOutComboBox items, with index 0 as the default layout. LoadStartupLayouts reads the catalog
 * and feeds each path through LoadLayoutFile into RegisterLayoutDataSet, then loads or captures
 * the default layout. SelectLayout captures the outgoing layout before applying the new one, and
 * MergeLayoutFile folds the chart's rows into an existing file. The rest shifts one side's data
 * along the X axis and raises the control's notification events.
 */
using ElneTix;
using LightningChartLib.WinForms.Charting;
using LightningChartLib.WinForms.Charting.Axes;
using LightningChartLib.WinForms.Charting.SeriesXY;
using LightningChartLib.WinForms.Charting.Views.ViewXY;
using Microsoft.VisualBasic;
using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Text;
using System.Windows.Forms;

namespace ZentaRio
{
	/// <summary>
	/// 连续图表类,实现图表控件的基本功能
	/// </summary>
	public partial class ELVENOChart : UserControl
	{
		/// <summary>
		/// 将控件中的图表布局信息合并到布局文件
		/// </summary>
		/// <param name="layoutData">控件中的布局信息</param>
		/// <param name="fileName">布局文件路径</param>
		/// <param name="layoutIndex">布局文件对象集合索引</param>
		/// <returns>是否已保存布局信息</returns>
		private bool MergeLayoutFile(DataSet layoutData, string fileName, int layoutIndex)
		{
			// 返回值
			bool saved = false;
			
			// 布局文件是否存在
			bool fileLoaded = false;

			// A layout with no tables returns false without touching files or snapshots; Tables[0]
			// is taken as the "Channel" table, which BuildLayoutSchema adds first.
			if (layoutData.Tables.Count != 0)
			{
				// Stays empty unless an existing file reads without error below.
				DataSet fileLayout = new DataSet(); // 当前图表布局文件中的信息
				
				#region 项目扩展名布局文件特殊处理
				// 布局文件扩展名为项目扩展名时
				if (Path.GetExtension(fileName).ToUpper() == ProjectExtension)
				{
					// 在布局文件名后增加“X”后缀
					fileName += "X";

					// 更新布局对象信息
					ChartLayout.DataSnapshot snapshot = (ChartLayout.DataSnapshot)snapshots[layoutIndex];
					// The extension test is on the uppercased extension, so it matches only if
					// ProjectExtension is uppercase; e.g. "Run1.ABC" with ProjectExtension ".ABC"
					// becomes "Run1.ABCX". The changed copy is stored back into the list, which
					// keeps the list right even if DataSnapshot is a value type.
					snapshot.FileName = fileName;
					// The catalog is rewritten at once so it lists the new "X" path.
					snapshots[layoutIndex] = snapshot;
					
					// 重新写入布局列表文件
					SaveLayoutList();

					// The catalog changed, so the result is true even if nothing else differs
					// later.
					saved = true;
				}
				#endregion
				
				#region 整理布局文件
				// 如果布局文件已存在
				if (File.Exists(fileName))
				{
					// Any read error is swallowed, so fileLoaded stays false and the else branch
					// replaces the file with the chart's data.
					try
					{
						// No XmlReadMode is passed, so the default (Auto) mode is used, unlike the
						// ReadSchema read in LoadLayoutFile.
						fileLayout.ReadXml(fileName);
						fileLoaded = true;
					}
					catch
					{ }
				}
				
				// 修正之前的布局文件
				if (fileLoaded)
				{
					System.Diagnostics.Stopwatch stopwatch = new System.Diagnostics.Stopwatch();
					stopwatch.Start();

					// 布局文件类没有添加的列进行添加
					foreach (DataColumn column in layoutData.Tables[0].Columns)
					{
						// Columns the chart has but the file lacks are added with the same type
						// and default value, so the later row copies can address them; UniqueID is
						// never added.
						if (! fileLayout.Tables[0].Columns.Contains(column.ColumnName))
						{
							if (column.ColumnName != "UniqueID")
							{
								DataColumn dc = new DataColumn { ColumnName = column.ColumnName, DataType = column.DataType, DefaultValue = column.DefaultValue };
								fileLayout.Tables[0].Columns.Add(dc);
								saved = true;
							}
						}
					}

					// 如果布局文件中有UniqueID列,则将其删除
					if (fileLayout.Tables[0].Columns.Contains("UniqueID"))
					{
						// A UniqueID column in the file is dropped, so later column checks and row
						// copies never see it.
						fileLayout.Tables[0].Columns.Remove("UniqueID");
						saved = true;
					}
					
					// 更新布局文件
					if (saved)
					{
						// Commits the schema changes before rows are edited.
						fileLayout.Tables[0].AcceptChanges();
					}
					
					// 空间中所有的图表布局信息哈希值
					Dictionary<string, DataRow> controlRows = new Dictionary<string, DataRow>();
					foreach (DataRow drs in layoutData.Tables[0].Rows)
					{
						// These four columns must hold strings; a DBNull cell makes the cast
						// throw, and nothing in this method catches that.
						string name = ((string)drs["Name"]).Replace("'", "");
						string displayName = ((string)drs["DisplayName"]).Replace("'", "");
						string deviceName = ((string)drs["DeviceName"]).Replace("'", "");
						string idSymbol = ((string)drs["IDSymbolBase64"]).Replace("'", "");

						// Single quotes are removed and the parts joined with "@"; e.g. Name "T1",
						// DisplayName "Temp", DeviceName "D'A", IDSymbolBase64 "QQ==" give
						// "T1@Temp@DA@QQ==".
						string key = name + "@" + displayName + "@" + deviceName + "@" + idSymbol;
						
						// When two chart rows share a key, the first one is kept.
						if (! (controlRows.ContainsKey(key)))
						{
							controlRows.Add(key, drs);
						}
					}
					
					// 根据当前空间中的图表布局列表更新布局文件
					foreach (DataRow drs in layoutData.Tables[0].Rows)
					{
						// Quotes are removed so the Select filter below stays a well-formed
						// expression; IDSymbolBase64 is not part of this match.
						string name = ((string)drs["Name"]).Replace("'", "");
						string displayName = ((string)drs["DisplayName"]).Replace("'", "");
						string deviceName = ((string)drs["DeviceName"]).Replace("'", "");
						
						// Every file row with the same three names is updated, so duplicates in
						// the file are all overwritten.
						foreach (DataRow dx in fileLayout.Tables[0].Select("Name = '" + name + "' AND DisplayName = '" + displayName + "' AND DeviceName = '" + deviceName + "'"))
						{
							// Tracks per row whether AcceptChanges is needed.
							bool rowChanged = false;
							
							foreach (DataColumn column in layoutData.Tables[0].Columns)
							{
								// The identity symbol is not copied over a matched row, and
								// UniqueID no longer exists in the file table.
								if (column.ColumnName != "IDSymbolBase64" && column.ColumnName != "UniqueID")
								{
									// Equals compares the boxed cell values, so only real
									// differences mark the file as changed.
									if (! dx[column.ColumnName].Equals(drs[column.ColumnName]))
									{
										dx[column.ColumnName] = drs[column.ColumnName];
										rowChanged = true;
										saved = true;
									}
								}
							}
							
							// 行信息修改时提交
							if (rowChanged)
							{
								// Each edited row is committed as soon as its columns are copied.
								dx.AcceptChanges();
							}
						}
					}
					
					// 读取并整理布局文件对象中的各行布局信息
					Dictionary<string, DataRow> fileRows = new Dictionary<string, DataRow>();
					// Built after the updates, so it reflects the edited file rows.
					foreach (DataRow drx in fileLayout.Tables[0].Rows)
					{
						string name = ((string)drx["Name"]).Replace("'", "");
						string displayName = ((string)drx["DisplayName"]).Replace("'", "");
						string deviceName = ((string)drx["DeviceName"]).Replace("'", "");
						string idSymbol = ((string)drx["IDSymbolBase64"]).Replace("'", "");

						// Same four-part key as the chart rows, so the two dictionaries can be
						// compared directly.
						string key = name + "@" + displayName + "@" + deviceName + "@" + idSymbol;
						
						if (! (fileRows.ContainsKey(key)))
						{
							fileRows.Add(key, drx);
						}
					}

					// 从空间中的图表布局信息中查找布局文件中不存在的通道
					foreach (KeyValuePair<string, DataRow> entry in controlRows)
					{
						// Matching here uses all four key parts, so IDSymbolBase64 decides whether
						// a chart row is appended as new.
						if (! (fileRows.ContainsKey(entry.Key)))
						{
							saved = true;
							DataRow dx = fileLayout.Tables[0].NewRow();
							foreach ( DataColumn column in layoutData.Tables[0].Columns)
							{
								// Only columns the file table has are copied, which leaves out
								// UniqueID.
								if (fileLayout.Tables[0].Columns.Contains(column.ColumnName))
								{
									dx[column.ColumnName] = entry.Value[column.ColumnName];
								}
							}
							fileLayout.Tables[0].Rows.Add(dx);
						}
					}

					// Commits the added rows; the write below still runs only when saved is true.
					fileLayout.Tables[0].AcceptChanges();

					// 如果布局文件中的信息更新
					if (saved)
					{
						// The file is written and the snapshot is repointed only when something
						// changed. A write error returns false, and the snapshot keeps its
						// previous data.
						try 
						{
							// 保存
							fileLayout.WriteXml(fileName, XmlWriteMode.WriteSchema);

							// 更新布局对象的对象信息
							ChartLayout.DataSnapshot snapshot = (ChartLayout.DataSnapshot)snapshots[layoutIndex];
							// The snapshot now holds the merged file data, not the chart's
							// DataSet.
							snapshot.DataCopy = fileLayout;
							snapshot.FileName = fileName;
							snapshots[layoutIndex] = snapshot;
						} 
						catch
						{ saved = false; }
					}
				}
				#endregion

				// 当前图表布局布局文件不存在时,直接保存空间中的信息作为布局文件
				else 
				{
					// 当前已保存标识符
					saved = true;
					// With no usable existing file, the control's layout becomes the file and the
					// snapshot directly. It returns false if the write fails.
					try 
					{
						// 保存
						layoutData.WriteXml(fileName, XmlWriteMode.WriteSchema);

						// 更新布局对象的对象信息
						ChartLayout.DataSnapshot snapshot = (ChartLayout.DataSnapshot)snapshots[layoutIndex];
						// The snapshot holds the caller's DataSet object itself.
						snapshot.DataCopy = layoutData;
						snapshot.FileName = fileName;
						snapshots[layoutIndex] = snapshot;
					} 
					catch
					{ saved = false; }
				}
			}
			
			return saved;
		}
		
		/// <summary>
		/// 根据当前空间中的信息,生成布局文件类对象信息
		/// </summary>
		/// <param name="layoutData">布局文件类对象</param>
		private void BuildLayoutSchema(ref DataSet layoutData)
		{
			// 布局文件名
			layoutData.DataSetName = "CTLayoutTemplate";

			#region 图表布局信息表
			// 图表布局信息表
			System.Data.DataTable dt = new System.Data.DataTable { TableName = "Channel" };
			// The order of these columns must match the positional values passed to dt.Rows.Add
			// below.
			dt.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Name", (byte) 10));
			dt.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("DisplayName", (byte) 10));
			dt.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("DeviceName", (byte) 10));
			dt.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("IDSymbolBase64", (byte) 10));
			dt.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Enabled", (byte) 1));
			dt.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("AxisIsVisible", (byte) 1));
			dt.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Minimum", (byte) 7));
			dt.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Maximum", (byte) 7));
			dt.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Color", (byte) 4));
			dt.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Format", (byte) 10));
			dt.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Thickness", (byte) 4));
			dt.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("LineType", (byte) 4));
			dt.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("SegmentIndex", (byte) 4));
			dt.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Formula", (byte) 10));
			dt.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Unit", (byte) 10));
			#endregion

			#region 空间类版本表
			// 空间类版本表
			System.Data.DataTable dtx = new System.Data.DataTable { TableName = "Version" };
			// Records appVersion as the table's only row.
			dtx.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Major", (byte) 4));
			dtx.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Minor", (byte) 4));
			dtx.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Build", (byte) 4));
			dtx.Columns.Add(DatasetStaticClass.MacroAggiungiCampo("Revision", (byte) 4));
			dtx.Rows.Add(appVersion.Major, appVersion.Minor, appVersion.Build, appVersion.Revision);
			#endregion
			
			// Only managed channels on the MAIN side are stored. Comparison-file channels are never part
			// of a layout.
			foreach (string wFileName in SeriesData.GetACopyOfPrivateDictionary().Keys)
			{
				// Unmanaged series are skipped.
				if (SeriesData.GetManaged(wFileName))
				{
					if (SeriesData.GetSide(wFileName) == CommonEnums.SIDE.MAIN)
					{
						// 通道颜色
						Color seriesColor = SeriesData.GetColor(wFileName);
						// Colour is stored as an OLE colour integer via ColorTranslator.ToOle, the
						// identity symbol as Base64 text, and the segment after ClampSegment.
						dt.Rows.Add(SeriesData.GetChannelFactoryName(wFileName),
						            SeriesData.GetChannelDisplayName(wFileName),
						            SeriesData.GetDeviceName(wFileName),
						            ProjectLibrary.ToBase64(SeriesData.GetIDSymbol(wFileName)),
						            SeriesData.GetSeriesVisible(wFileName),
						            SeriesData.GetAxisVisible(wFileName),
						            SeriesData.GetMinimum(wFileName),
						            SeriesData.GetMaximum(wFileName),
						            ColorTranslator.ToOle(seriesColor),
						            SeriesData.GetFormat(wFileName),
						            SeriesData.GetThickness(wFileName),
						            SeriesData.GetLineType(wFileName),
						            ClampSegment(wFileName, SeriesData.GetSegment(wFileName)),
						            SeriesData.GetFormula(wFileName),
						            SeriesData.GetUnit(wFileName));
					}
				}
			}
			
			// Channel is added before Version, which is why MergeLayoutFile can use Tables[0].
			layoutData.Tables.Add(dt);
			layoutData.Tables.Add(dtx);
		}
		
		/// <summary>
		/// 对条件过滤字符串进行特殊字符转义
		/// </summary>
		/// <param name="inputString">待过滤字符串</param>
		/// <returns>返回过滤完毕的字符串</returns>
		private string EscapeFilterValue(string inputString)
		{
			// Each character is copied, with escapes for DataColumn expression syntax.
			StringBuilder sb = new StringBuilder(inputString.Length);
			for (int i = 0; i < inputString.Length; i++)
			{
				char ch = inputString[i];
				switch (ch)
				{
					// A single quote is doubled; e.g. "a'b" becomes "a''b".
					case '\'':
						sb.Append("''");
						break;
					case '[':
					case ']':
					case '%':
					case '*':
						// Bracket and wildcard characters are wrapped in brackets; e.g. "x*"
						// becomes "x[*]" and "[" becomes "[[]".
						sb.Append("[" + ch + "]");
						break;
					default:
						sb.Append(ch);
						break;
				}
			}
			
			// Returns an empty string for empty input.
			return sb.ToString();
		}
		
		/// <summary>
		/// 将布局文件类中的信息添加到显示选择框
		/// </summary>
		/// <param name="isDefaultLayout">是否为默认布局</param>
		/// <param name="layoutData">当前布局文件类对象</param>
		/// <param name="fileName">布局文件完整路径</param>
		/// <param name="layoutIndex">布局对象集合索引</param>
		/// <param name="isExisting">是否修改现有的图表布局</param>
		/// <returns>读取布局文件类是否成功</returns>
		private bool RegisterLayoutDataSet(bool isDefaultLayout, DataSet layoutData, string fileName, ref int layoutIndex, bool isExisting)
		{
			// A file counts as a layout only with this DataSetName, a "Channel" table and the five
			// columns checked below.
			if (layoutData.DataSetName == "CTLayoutTemplate")
			{
				if (layoutData.Tables.Contains("Channel"))
				{
					if (layoutData.Tables["Channel"].Columns.Contains("Name") && layoutData.Tables["Channel"].Columns.Contains("Enabled") && layoutData.Tables["Channel"].Columns.Contains("Minimum") && layoutData.Tables["Channel"].Columns.Contains("Maximum") && layoutData.Tables["Channel"].Columns.Contains("Color"))
					{
						// For a new layout the combo index returned by Items.Add is used as the
						// snapshot index, so combo items and snapshots must stay the same length.
						ChartLayout.DataSnapshot snapshot = new ChartLayout.DataSnapshot(layoutData, fileName);

						// 若为新添加的图表布局
						if (! isExisting)
						{
							// 布局文件名添加到显示选择框
							layoutIndex = LayOutComboBox.Items.Add(Path.GetFileNameWithoutExtension(fileName.ToUpper()));

							// 为选择框中每项指定布局信息
							snapshots.Add(snapshot);
						}
						// 若为修改现有的图表布局
						else 
						{
							// 若不是当前图表的默认布局
							if (layoutIndex > 0)
							{
								// 更新显示选择框
								LayOutComboBox.Items[layoutIndex] = Path.GetFileNameWithoutExtension(fileName.ToUpper());
							}
							// 当前图表的默认布局
							else 
							{
								// 更新列表框
								LayOutComboBox.Items[0] = ElneTix.LanguageAndUIStaticClass.Tr("DefaultChannelList");
							}
							// 图表布局集合中的布局信息更新
							snapshots[layoutIndex] = snapshot;
						}
					}
					else 
					{
						// 标记为无效索引
						if (! isDefaultLayout)
						{
							// A failed non-default load reports -1; the default layout keeps its
							// index.
							layoutIndex = -1;
						}
						return false;
					}
				}
				else 
				{
					// 标记为无效索引
					if (! isDefaultLayout)
					{
						layoutIndex = -1;
					}
					return false;
				}
			}
			else 
			{
				// 标记为无效索引
				if (! isDefaultLayout)
				{
					layoutIndex = -1;
				}
				return false;
			}
			
			layoutData.Dispose();
			
			// Reached only after the snapshot and combo item are registered.
			return true;
		}
		
		/// <summary>
		/// 读取布局文件到布局文件类对象
		/// </summary>
		/// <param name="isDefaultLayout">是否为默认布局文件</param>
		/// <param name="fileName">布局文件完整路径</param>
		/// <param name="layoutIndex">布局文件类集合索引</param>
		/// <param name="confirmed">布局文件名是否确认无误</param>
		/// <returns>读取文件是否成功</returns>
		private bool LoadLayoutFile(bool isDefaultLayout, string fileName, ref int layoutIndex, bool confirmed)
		{
			// 是否为现有的布局
			bool isExisting = false;

			// 布局文件名
			string layoutName = System.IO.Path.GetFileNameWithoutExtension(fileName).ToUpper();

			// 当前布局文件类对象索引
			if (isDefaultLayout)
			{
				// The default layout always replaces the entry at the index the caller passes.
				isExisting = true;
			}
			else 
			{
				// The search starts at 1 because index 0 is the default layout; paths are compared
				// case-insensitively.
				for (int i = 1; i < snapshots.Count; i++)
				{
					if (fileName.ToUpper() == ((ChartLayout.DataSnapshot)snapshots[i]).FileName.ToUpper())
					{
						// An unconfirmed path that is already listed shows message 34 and returns
						// false, leaving layoutIndex unchanged.
						if (! confirmed)
						{
							string[] messageArgs = new string[] {layoutName.ToUpper()};
							ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_MsgBox(OwnerForm, MsgBoxStyle.OkOnly, 34, messageArgs);
							return false;
						}
						// A confirmed duplicate reuses that entry instead of adding a new combo
						// item.
						layoutIndex = i;
						isExisting = true;
						break;
					}
				}
			}
			
			DataSet fileData = new DataSet();
			if (System.IO.File.Exists(fileName))
			{
				try
				{
					// ReadSchema mode reads the schema written by WriteXml with WriteSchema
					// elsewhere in this class.
					fileData.ReadXml(fileName, XmlReadMode.ReadSchema);
					return RegisterLayoutDataSet(isDefaultLayout, fileData, fileName, ref layoutIndex, isExisting);
				}
				catch
				{
					// A read or registration error sets -1 for non-default layouts and returns
					// false.
					if (! isDefaultLayout)
					{
						layoutIndex = -1;
					}
					return false;
				}
			} 
			else 
			{
				// A missing default file is created from the current chart with its Channel rows
				// cleared, so it holds only the schema and the Version row; this write is not
				// guarded.
				if (isDefaultLayout)
				{
					CaptureLayout(layoutIndex, fileName);
					ChartLayout.DataSnapshot snapshot = (ChartLayout.DataSnapshot)snapshots[layoutIndex];
					snapshot.DataCopy.Tables["Channel"].Rows.Clear();
					snapshot.DataCopy.WriteXml(fileName, XmlWriteMode.WriteSchema);
					
					return true;
				} 
				else 
				{
					// A missing non-default file is skipped and layoutIndex keeps its value.
					return false;
				}
			}
		}
		
		/// <summary>
		/// 设定当前图表布局对象数据集
		/// </summary>
		/// <param name="layoutIndex">布局对象集合索引</param>
		/// <param name="applyLayout">是否将布局应用到图表</param>
		/// <param name="saveList">是否重新保存布局列表文件</param>
		/// <param name="hideGrid">更新时是否隐藏统计框</param>
		private void SelectLayout(int layoutIndex, bool applyLayout, bool saveList, bool hideGrid)
		{
			// 所选布局文件路径
			string layoutPath = "";

			// A null entry or a failed cast gives an empty path.
			if (snapshots[layoutIndex] != null)
			{
				try
				{
					layoutPath = ((ChartLayout.DataSnapshot)snapshots[layoutIndex]).FileName;
				}
				catch
				{
					layoutPath = "";
				}
			}

			// 等于之前加载的布局
			if (currentStatusText == layoutPath)
			{
				// Reselecting the layout already shown does nothing: no capture, no apply, no
				// combo change, no catalog save.
				return;
			}

			// Remembered so the next call can detect a reselection.
			currentStatusText = layoutPath;

			// 不等于默认布局索引时
			if (lastSelectedIndex != -1)
			{
				// 关闭原来当前的布局对象
				string previousPath;
				try
				{
					// The outgoing layout is captured from the chart before the new one is
					// applied, so its in-memory snapshot keeps the user's latest settings.
					previousPath = ((ChartLayout.DataSnapshot)snapshots[lastSelectedIndex]).FileName;
				}
				catch
				{
					previousPath = "";
				}
				if (layoutPath != previousPath)
				{
					// CaptureLayout only sets previousPath as the file name when that entry is
					// null or has no file name.
					CaptureLayout(lastSelectedIndex, previousPath);
				}
			}
			
			// 修改当前布局对象索引
			lastSelectedIndex = layoutIndex;
			
			// 加载当前布局
			if (applyLayout)
			{
				// The update depths are saved so the finally block can close exactly the updates
				// opened here.
				int chartDepth = nativeUpdateDepth, overviewDepth = overviewUpdateDepth;
				try 
				{
					// 当前布局的对象标签
					DataSet Dsx = ((ChartLayout.DataSnapshot)snapshots[lastSelectedIndex]).DataCopy;

					// 关闭光标事件处理
					SetCursorPositionHandler(false);
					// Cursor handlers are detached so the changes made by the layout do not fire
					// them.
					SetCursor0MouseDownHandler(false);
					SetCursor0MouseUpHandler(false);
					SetCursor1PositionHandler(false);
					SetCursor1MouseDownHandler(false);
					ToggleCursorMouseUp(false);

					// 关闭主图表更新事件
					ToggleFirstCursorPositionChanged(false);
					// The chart's cursor change and click events are turned off for the same
					// reason.
					ToggleFirstCursorMouseClick(false);
					ToggleSecondCursorPositionChanged(false);
					ToggleSecondCursorMouseClick(false);

					// 开始图表更新
					BeginChartUpdate();
					// Both charts are batched while channel settings are applied.
					BeginOverviewUpdate();
					
					// 设置布局对象的标签
					ApplyChannelLayout(Dsx);
					
					// 更新图表
					SetSeriesSegment();
					// hideGrid passes through to UpdateSeriesDataGrid.
					UpdateSeriesDataGrid(hideGrid);
					SeriesDataGrid_SelectionChanged_ForQuickGrid_Code();
					
					// 重置图表布局
					EndChartUpdate();
					// The first batch is closed before the visibility rebuild, which runs between
					// the two update pairs.
					EndOverviewUpdate();
					RegenChartSeriesAndAxesVisibility_WithChartUpdate();
					BeginChartUpdate();
					BeginOverviewUpdate();
					// Y-axis positions are fixed in a second batch after visibility is rebuilt.
					FixYAxesPositionMainChart_WithoutMainChartUpdate();
					EndChartUpdate();
					EndOverviewUpdate();
				} 
				catch (Exception ex)
				{
					// Errors are only printed; the combo selection and catalog save below still
					// run.
					GallaNor.CommonModuleAC.SuperDebugPrint(ex.Message);
				}
				finally
				{
					// A layout that fails partway still ends the updates it began and reattaches
					// the events, so the charts do not stay frozen.
					while (nativeUpdateDepth > chartDepth) EndChartUpdate();
					while (overviewUpdateDepth > overviewDepth) EndOverviewUpdate();
					// 恢复主图表更新事件
					ToggleFirstCursorPositionChanged(true);
					// Events are restored in the finally block, so they come back even after an
					// error.
					ToggleFirstCursorMouseClick(true);
					ToggleSecondCursorPositionChanged(true);
					ToggleSecondCursorMouseClick(true);
					
					// 恢复光标事件处理
					SetCursorPositionHandler(true);
					// Cursor handlers are reattached after the chart events.
					SetCursor0MouseDownHandler(true);
					SetCursor0MouseUpHandler(true);
					SetCursor1PositionHandler(true);
					SetCursor1MouseDownHandler(true);
					ToggleCursorMouseUp(true);
				}
			}
			
			// 设置显示选择框当前索引
			LayOutComboBox.SelectedIndex = layoutIndex;

			// 重新保存布局列表
			if (saveList)
			{
				// The catalog is written only when asked, so loading at startup does not rewrite
				// it.
				SaveLayoutList();
			}
		}
		
		/// <summary>
		/// 删除多余的布局文件,图表布局文件个数可少不可多
		/// </summary>
		private void SaveLayoutList()
		{
			// 图表布局文件名
			string catalogPath;

			// 公共布局文件路径
			if (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CommonLayout", bool.FalseString).settingValue == bool.TrueString || ChartName[0] == "")
			{
				// The shared catalog is used when the CommonLayout setting is true or no chart
				// file name is set; otherwise it sits beside the chart file with the same base
				// name, e.g. "Tests\Run1.dat" gives "Tests\Run1" plus CatalogExtension.
				catalogPath = LandaVik.Folders.Directory_Common_ECT() + @"\DefaultLayoutCatalog" + CatalogExtension;
			}
			// 试验文件路径
			else 
			{
				catalogPath = System.IO.Path.GetDirectoryName(ChartName[0]) + @"\" + System.IO.Path.GetFileNameWithoutExtension(ChartName[0]) + CatalogExtension;
			}

			// 当只有一个图表布局选项时,清除布局文件
			if (LayOutComboBox.Items.Count == 1)
			{
				// 布局文件存在
				if (File.Exists(catalogPath))
				{
					// With only the default item left, the catalog is deleted; deletion errors are
					// ignored.
					try
					{
						// 删除布局文件
						File.Delete(catalogPath);
					}
					catch
					{ }
				}
			} 
			// 多个图表布局选项时,重新整理布局文件
			else 
			{
				// 布局列表
				List<string> layoutPaths = new List<string>();

				// 第一个图表布局选项对应默认布局,不需要保存
				for (int i = 1; i < LayOutComboBox.Items.Count; i++)
				{
					// Index 0 is the default layout and is never listed in the catalog.
					string layoutPath;
					try
					{
						layoutPath = ((ChartLayout.DataSnapshot)snapshots[i]).FileName;
					}
					catch
					{
						layoutPath = "";
					}

					// Entries with no file name, or whose snapshot cannot be read, are left out.
					if (layoutPath != "")
					{
						// 保存图表布局文件路径
						layoutPaths.Add(layoutPath);
					}
				}

				// 当公共图表布局列表不为空时写入文件
				if (layoutPaths.Count > 0)
				{
					// Writes one path per line; if every entry was left out, nothing is written
					// and any old catalog remains.
					try
					{
						// 写文件
						System.IO.File.WriteAllLines(catalogPath, layoutPaths.ToArray());
					}
					catch
					{ }
				}
			}
		}
		
		/// <summary>
		/// 依据空间中的数据生成布局文件类对象
		/// </summary>
		/// <param name="layoutIndex">布局文件类集合索引</param>
		/// <param name="fileName">布局文件名,保存为完整路径</param>
		private void CaptureLayout(int layoutIndex, string fileName)
		{
			// A fresh DataSet is always built from the current chart state.
			DataSet layoutData = new DataSet();
			BuildLayoutSchema(ref layoutData);
			
			// 新建或修改布局对象信息
			ChartLayout.DataSnapshot snapshot;

			// 根据当前空间中的信息,修改布局对象信息
			if (snapshots[layoutIndex] == null)
			{
				// A null entry gets a new snapshot with the given file name.
				snapshot = new ChartLayout.DataSnapshot(layoutData, fileName);
			}
			// 之前未保存布局文件,保存布局文件路径并更新布局文件信息
			else if (((ChartLayout.DataSnapshot)snapshots[layoutIndex]).FileName == "")
			{
				// An entry with no file name yet takes the given one.
				snapshot = new ChartLayout.DataSnapshot(layoutData, fileName);
			}
			// 否则仅更新布局文件信息
			else 
			{
				// Otherwise the stored file name is kept and the fileName argument is not used.
				snapshot = (ChartLayout.DataSnapshot)snapshots[layoutIndex];
				snapshot.DataCopy = layoutData;
			}
			// The entry is stored back into the list.
			snapshots[layoutIndex] = snapshot;
		}
		
		#region -------------------------公共函数-------------------------
		
		/// <summary>
		/// 加载图表布局信息
		/// </summary>
		/// <remarks>修改默认通道列表的名称</remarks>
		/// <param name="hideGridDuringUpdate">默认布局初始化图表时是否隐藏统计框</param>
		public void StartLayouts(bool hideGridDuringUpdate)
		{
			// 默认加载布局文件,删除所有的布局对象信息
			while (LayOutComboBox.Items.Count > 1)
			{
				// After the last item is removed, Count equals its old index, so the matching
				// snapshot goes; e.g. with 3 items, item 2 is removed, Count becomes 2, and
				// snapshots.RemoveAt(2) follows. Item 0 and its snapshot are kept.
				LayOutComboBox.Items.RemoveAt(LayOutComboBox.Items.Count - 1);
				snapshots.RemoveAt(LayOutComboBox.Items.Count);
			}
			
			LoadStartupLayouts(hideGridDuringUpdate);
		}
		
		/// <summary>
		/// 综合布局文件和空间的布局信息,加载默认布局
		/// </summary>
		/// <param name="hideGridDuringUpdate">默认布局初始化图表时是否隐藏统计框</param>
		private void LoadStartupLayouts(bool hideGridDuringUpdate)
		{
			// 当前图表布局文件路径
			string catalogPath = "";

			// 指向公共布局文件
			if (SettingsStaticClass.ApplicationLevelSettingsObj.GetGeneralSetting("CommonLayout", bool.FalseString).settingValue == bool.TrueString || ChartName[0] == "")
			{
				// Same catalog path rule as SaveLayoutList.
				catalogPath = LandaVik.Folders.Directory_Common_ECT() + @"\DefaultLayoutCatalog" + CatalogExtension;
			}
			// 指向试验文件路径
			else 
			{
				catalogPath = System.IO.Path.GetDirectoryName(ChartName[0]) + @"\" + System.IO.Path.GetFileNameWithoutExtension(ChartName[0]) + CatalogExtension;
			}

			// 查看布局文件是否存在
			if (File.Exists(catalogPath))
			{
				// 布局文件列表
				string[] layoutFiles;
				try
				{
					// An unreadable catalog returns at once, so the default layout is neither
					// loaded nor selected.
					layoutFiles = System.IO.File.ReadAllLines(catalogPath);
				}
				catch
				{
					return;
				}
				
				// 读取布局文件并保存到列表框中
				for (int i = 0; i < layoutFiles.Length; i++)
				{
					string layoutFile = layoutFiles[i];
					// Each file starts at -1; a failed load is skipped, and a successful one is
					// appended to the combo and snapshots.
					int index = -1;
					LoadLayoutFile(false, layoutFile, ref index, false);
				}
			}
			
			// 修改布局对象
			int layoutIndex = 0;
			if (applySavedChannelProperties)
			{
				// The default layout lives at index 0 and is applied only if it loaded; the
				// catalog is not rewritten.
				bool loaded = LoadLayoutFile(true, defaultChannelPropertiesPath, ref layoutIndex, true);
				SelectLayout(layoutIndex, loaded, false, hideGridDuringUpdate);
			}
			else 
			{
				// Without saved channel properties, the default snapshot is captured from the
				// chart with its Channel rows cleared.
				CaptureLayout(layoutIndex, defaultChannelPropertiesPath);
				((ChartLayout.DataSnapshot)snapshots[layoutIndex]).DataCopy.Tables["Channel"].Rows.Clear();
			}

			// 选择框选择之前的项目
			LayOutComboBox.SelectedItem = LayOutComboBox.Items[layoutIndex];

			// 更新布局对象索引
			lastSelectedIndex = layoutIndex;
		}

		/// <summary>
		/// 关闭对比图表
		/// </summary>
		public void CloseComparisonFile()
		{
			// 清除对比文件的通道, 文件路径为空
			ClearSeriesGroupWithNotifications(CommonEnums.SIDE.COMPARED, "");

			// 已加载文件个数
			LoadedFileCount = 1;

			// 统计表对比列不可见
			((System.Windows.Forms.DataGridView)seriesDataGrid).Columns["SideC"].Visible = false;
			
			// 计算横轴缩放范围
			double xMin = DataMinimums[0];
			// The X range is reset to the MAIN side's extent alone, index 0 of the min and max
			// arrays.
			double xMax = DataMaximums[0];
			((AxisBase)((List<AxisX>)mainChart.ViewXY.XAxes)[0]).SetRange(xMin, xMax);
			((AxisBase)((List<AxisX>)overviewChart.ViewXY.XAxes)[0]).SetRange(xMin, xMax);
			// The band range and zoom box follow the same span.
			SetBandRange(xMin, xMax);
			
			// 初始化缩略图框
			ZoomHandler.Reset(xMin, xMax);
			
			// 修改图表标题
			NotifyRangeChanged();
			// Refreshes the grid with its comparison column hidden.
			UpdateSeriesDataGrid(true);
			
			// 刷新图表
			((System.Windows.Forms.Control)mainChart).Invalidate();
			((System.Windows.Forms.Control)overviewChart).Invalidate();
		}
		
		/// <summary>
		/// 修改对比试验光标数据
		/// </summary>
		public void OffsetBetween2XValue()
		{
			// 计算纵标线偏移量
			double offset = primaryCursor.ValueAtXAxis - secondaryCursor.ValueAtXAxis;

			// 更新偏移量
			ApplyOffset(offset);
			// The compared side is shifted by primary minus secondary, then the second cursor is
			// moved onto the first; e.g. with primary 12.5 and secondary 10.0, the compared data
			// moves by +2.5.
			secondaryCursor.ValueAtXAxis = primaryCursor.ValueAtXAxis;
		}
		
		/// <summary>
		/// 修改对比图表数据
		/// </summary>
		public void OffsetComparedData()
		{
			// 对话框取消标识符
			bool cancelled = false;
			
			// 输入字符过滤器
			string allowedChars;
			
			// A decimal point is allowed only when the MAIN duration is positive; otherwise only
			// whole numbers can be typed.
			if (Duration[0] > 0)
			{
				allowedChars = "0123456789.-";
			}
			else 
			{
				allowedChars = "0123456789-";
			}
			
			// 对话框提示参数
			string[] promptArgs = null;

			// 显示对话框输入偏移量
			string input = ElneTix.LanguageAndUIStaticClass.Filtered_Gestione_InputBox(OwnerForm, 0, promptArgs, "0", allowedChars, ref cancelled, false);
			
			// A cancelled dialog changes nothing.
			if (! (cancelled))
			{
				// 根据输入的偏移量更新对比文件
				try
				{
					// 输入无效标识符
					bool invalid = false;

					// 获取时间偏移量
					double offset = LandaVik.StringModule.ValVirgoleDouble(input, ref invalid);
					// Text that does not parse sets invalid and is ignored without a message.
					if (!invalid)
					{
						ApplyOffset(offset);
					}
				}
				catch
				{ }
			}
		}
		
		/// <summary>
		/// 更新对比文件的时间轴偏移量
		/// </summary>
		/// <param name="offset">偏移量</param>
		private void ApplyOffset(double offset)
		{
			// 更新图表鼠标显示
			this.Cursor = System.Windows.Forms.Cursors.WaitCursor;

			// Offset errors are swallowed, and the wait cursor is reset either way.
			try
			{
				// 偏移更新
				OffsettaGrafico(offset, CommonEnums.SIDE.COMPARED);
			}
			catch
			{ }
			// Restored after success or failure alike.
			this.Cursor = System.Windows.Forms.Cursors.Default;
		}
		
		/// <summary>
		/// 图表进行偏移处理
		/// </summary>
		/// <param name="offset">偏移量</param>
		/// <param name="side">图表文件标识符</param>
		public void OffsettaGrafico(double offset, CommonEnums.SIDE side)
		{
			// 试验文件记录累计偏移量
			if (side == CommonEnums.SIDE.MAIN)
			{
				// Only the MAIN side accumulates the offset in lastCursorX.
				lastCursorX += offset;
			}
			
			// 开始主图表和导航图表更新
			BeginChartUpdate();
			// Both charts are batched while every shifted item moves.
			BeginOverviewUpdate();
			
			// 偏移处理
			foreach (string seriesKey in SeriesData.GetACopyOfPrivateDictionary().Keys)
			{
				// Only series of the given side are shifted.
				if (SeriesData.GetSide(seriesKey) == side)
				{
					OffsetXValues(seriesKey, offset);
				}
			}
			
			// 主图表和导航图表区域偏移量
			for (int i = 0; i < mainChart.ViewXY.Bands.Count; i++)
			{
				// Overview bands are shifted at the same index as main-chart bands, so both band
				// lists must be in the same order.
				if ((CommonEnums.SIDE) mainChart.ViewXY.Bands[i].Tag == side)
				{
					mainChart.ViewXY.Bands[i].ValueBegin += offset;
					mainChart.ViewXY.Bands[i].ValueEnd += offset;
					overviewChart.ViewXY.Bands[i].ValueBegin += offset;
					overviewChart.ViewXY.Bands[i].ValueEnd += offset;
				}
			}
			
			// 主图表光标偏移量
			for (int i = 2; i < mainChart.ViewXY.LineSeriesCursors.Count; i++)
			{
				// Cursors at indices 0 and 1 are never shifted.
				if ((CommonEnums.SIDE) mainChart.ViewXY.LineSeriesCursors[i].Tag == side)
				{
					mainChart.ViewXY.LineSeriesCursors[i].ValueAtXAxis += offset;
					overviewChart.ViewXY.LineSeriesCursors[i].ValueAtXAxis += offset;
				}
			}
			
			// 主图表文本偏移量
			for (int i = 1; i < mainChart.ViewXY.Annotations.Count; i++)
			{
				// The annotation at index 0 is never shifted, and annotations move only in the
				// main chart.
				if ((CommonEnums.SIDE) mainChart.ViewXY.Annotations[i].Tag == side)
				{
					mainChart.ViewXY.Annotations[i].TargetAxisValues.X += offset;
				}
			}

			// The side's enum value indexes the extent arrays, so only MAIN and COMPARED (indices
			// 0 and 1) are read below.
			DataMinimums[(int)side] += offset;
			DataMaximums[(int)side] += offset;
			
			// 设定横轴缩放值
			double xMin, xMax;
			// The X range spans both sides; e.g. MAIN 0–100 and COMPARED 0–80 shifted by +30 (now
			// 30–110) give 0–110.
			if (DataMinimums[0] < DataMinimums[1])
			{
				xMin = DataMinimums[0];
			}
			else 
			{
				xMin = DataMinimums[1];
			}
			if (DataMaximums[0] > DataMaximums[1])
			{
				xMax = DataMaximums[0];
			}
			else 
			{
				xMax = DataMaximums[1];
			}
			
			// 设置主图表和副图表的缩放值
			((AxisBase)((List<AxisX>)mainChart.ViewXY.XAxes)[0]).SetRange(xMin, xMax);
			((AxisBase)((List<AxisX>)overviewChart.ViewXY.XAxes)[0]).SetRange(xMin, xMax);
			// The band range and zoom box follow the new combined span.
			SetBandRange(xMin, xMax);
			ZoomHandler.Reset(xMin, xMax);
			
			// 重绘图表标题
			NotifyRangeChanged();
			
			// 结束图表更新
			EndChartUpdate();
			// Closes the batches opened above.
			EndOverviewUpdate();
		}
		#endregion

		/// <summary>
		/// 发送事件通知横轴范围变化
		/// </summary>
		private void NotifyRangeChanged()
		{
			// The null check skips raising the event when nothing is subscribed.
			if (RangeChanged != null)
			{
				RangeChanged(this, System.EventArgs.Empty);
			}
		}

		/// <summary>
		/// 发送事件通知数据已刷新
		/// </summary>
		private void OnDataRefreshed()
		{
			if (DataRefreshed != null)
			{
				// Raised only when there are subscribers.
				DataRefreshed(this, System.EventArgs.Empty);
			}
		}

		/// <summary>
		/// 发送事件通知显示已更新
		/// </summary>
		private void OnDisplayUpdated()
		{
			if (DisplayUpdated != null)
			{
				// Raised only when there are subscribers.
				DisplayUpdated(this, System.EventArgs.Empty);
			}
		}

		/// <summary>
		/// 发送事件修改通道属性
		/// </summary>
		/// <param name="rowIndex">表格行标</param>
		private void OnSideSelected(int rowIndex)
		{
			// 修改的通道名称
			channelFileId = System.Convert.ToString(((System.Windows.Forms.DataGridView)seriesDataGrid).Rows[rowIndex].Cells["SideC"].Value);
			// channelFileId is set before the event, so handlers can read the chosen row's SideC
			// value; a null cell gives an empty string.
			if (SideSelected != null)
			{
				SideSelected(this, System.EventArgs.Empty);
			}
		}

		/// <summary>
		/// 更新主图表横轴的缩放值,不执行图表X轴变化相关的事件
		/// </summary>
		/// <param name="xmin">横轴起始值</param>
		/// <param name="xmax">横轴终值</param>
		public void PerformProgrammaticMainChartXRange(double xmin, double xmax)
		{
			// SetRange runs inside a main-chart update batch.
			BeginChartUpdate();
			((AxisBase)((List<AxisX>)mainChart.ViewXY.XAxes)[0]).SetRange(xmin, xmax);
			EndChartUpdate();
		}

		/// <summary>
		/// 更新导航图表横轴的缩放值,不执行图表X轴变化相关的事件
		/// </summary>
		/// <param name="xmin">横轴起始值</param>
		/// <param name="xmax">横轴终值</param>
		public void PerformProgrammaticZoomChartXRange(double xmin, double xmax)
		{
			// SetRange runs inside an overview-chart update batch.
			BeginOverviewUpdate();
			((AxisBase)((List<AxisX>)overviewChart.ViewXY.XAxes)[0]).SetRange(xmin, xmax);
			EndOverviewUpdate();
		}

        /// <summary>
        /// 获取光标个数
        /// </summary>
        /// <returns>光标个数</returns>
        public int GetCursorsCount()
        {
            // Returns the CursorsCount value unchanged.
            return CursorsCount;
        }
    }
}
