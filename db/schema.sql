CREATE TABLE IF NOT EXISTS items (
    "IDC" integer PRIMARY KEY,
    "CONTEXT" text,
    "THUMBNAIL" text,
    "TITLE" text,
    "PROVIDER" text,
    "CONTEXTG" text,
    "PROJECT" text,
    ro_from integer,
    ro_to integer,
    fts tsvector GENERATED ALWAYS AS (to_tsvector('simple', coalesce("TITLE", '') || ' ' || coalesce("PROVIDER", ''))) STORED,
    title_fts tsvector GENERATED ALWAYS AS (to_tsvector('simple', coalesce("TITLE", ''))) STORED,
    provider_fts tsvector GENERATED ALWAYS AS (to_tsvector('simple', coalesce("PROVIDER", ''))) STORED
);

CREATE TABLE IF NOT EXISTS user_areas (
    gid integer PRIMARY KEY,
    "CONTEXT" text,
    "THUMBNAIL" text,
    "TITLE" text,
    "CONTEXTG" text,
    "User" text,
    "Collection" text
);
