Imports SQLCloud
Imports System.Windows.Forms

Partial Public Class MainClass

		Public Sub EnviaMovsinv()


				Dim s As String = ""
				Dim ok As Boolean = False

				Console.WriteLine("Movsinv de la sucursal ")

				' Adds the export flag the query below filters on.
				sql.SQLExec("ALTER TABLE movsinv ADD exportado INT NOT NULL DEFAULT((0))")

				' Newest first; older pending movements wait until newer ones are flagged.
				Dim Movsinv As Object = sql.SQLTable("SELECT TOP 100 * FROM movsinv WHERE exportado = 0 ORDER BY f_movim DESC", ConnectionString)
				Dim cfd As Object = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
				Dim Econfig As Object = sql.SQLTable("SELECT * FROM econfig", ConnectionString)

				' Without a cfd_datos row there is no business area to tag, so nothing is sent.
				If cfd.Rows.Count = 0 Then
						Exit Sub
				End If

				For Each registro As System.Data.DataRow In Movsinv.Rows

						Application.DoEvents()

						' A branch's consec values can repeat at other branches, so an earlier
						' copy is matched by consecremoto and business area together; quotes in
						' the area are doubled.
						Dim Movsinvmatriz As Object = sqlRemoto.SQLTable( "SELECT consec FROM movsinv WHERE consecremoto = " & registro("consec") & " AND areadenegocio = '" & Replace("" & cfd.Rows(0)("areadenegocio"), "'", "''") & "'", sqlRemoto.ConnectionString)

						If Movsinvmatriz.Rows.Count = 0 Then

								' Clears fields left from the previous movement's insert.
								sqlRemoto.Reset()

								sqlRemoto.CreateInsert("movsinv")
								sqlRemoto.AddField("operacion",registro("operacion"))
								sqlRemoto.AddField("movimiento",registro("movimiento"))
								sqlRemoto.AddField("ent_sal",registro("ent_sal"))
								sqlRemoto.AddField("tipo_movim",registro("tipo_movim"))
								sqlRemoto.AddField("no_referen",registro("no_referen"))
								sqlRemoto.AddField("articulo",registro("articulo"))
								sqlRemoto.AddField("f_movim",registro("f_movim"))
								sqlRemoto.AddField("cantidad",registro("cantidad"))
								sqlRemoto.AddField("costo",registro("costo"))
								sqlRemoto.AddField("costopromedio",registro("costopromedio"))
								sqlRemoto.AddField("existencia",registro("existencia"))
								sqlRemoto.AddField("almacen",registro("almacen"))
								sqlRemoto.AddField("exist_alm",registro("exist_alm"))

								sqlRemoto.AddField("precio_vta",registro("precio_vta"))
								sqlRemoto.AddField("por_costea",registro("por_costea"))
								sqlRemoto.AddField("cerrado",registro("cerrado"))

								sqlRemoto.AddField("usuario",registro("usuario"))
								sqlRemoto.AddField("usufecha",registro("usufecha"))
								sqlRemoto.AddField("usuhora",registro("usuhora"))
								sqlRemoto.AddField("prcantidad",registro("prcantidad"))

								sqlRemoto.AddField("id_salida",registro("id_salida"))
								sqlRemoto.AddField("id_entrada",registro("id_entrada"))
								sqlRemoto.AddField("reordena",registro("reordena"))
								sqlRemoto.AddField("donativo",registro("donativo"))
								sqlRemoto.AddField("afectacosto",registro("afectacosto"))

								' Turns a null puid into an empty string.
								sqlRemoto.AddField("puid","" & registro("puid"))
								sqlRemoto.AddField("AREADENEGOCIO",cfd.Rows(0)("areadenegocio"))
								sqlRemoto.AddField("consecremoto",registro("consec"))

								'Agregando el nombre del usuario
								Dim usuario As Object = sql.SQLTable("SELECT nombre FROM usuarios WHERE usuario = '" & Replace("" & registro("Usuario"), "'", "''") & "'", ConnectionString)
								If usuario.Rows.Count > 0 Then
										sqlRemoto.AddField("usuarionombre", usuario.Rows(0)("nombre"))
								Else
										' Falls back to the login when no user row matches.
										sqlRemoto.AddField("usuarionombre", registro("Usuario"))
								End If

								sqlRemoto.CreateQuery()
								Dim rv As Object = sqlRemoto.Exec()
								If rv <> "Ok." Then
										Console.WriteLine("Salvando movsinv " & rv)
										Continue For
								End If

						End If

						' This runs both for rows inserted now and for rows already found at head
						' office, so neither is selected on later runs; a row whose insert failed
						' stays unexported for the next run.
						s = sql.SQLExec("UPDATE movsinv SET exportado = 1 WHERE consec = " & registro("consec"))
						Console.WriteLine("Movsinv correctamente importado: " & registro("consec"))

				Next

		End Sub

End Class
